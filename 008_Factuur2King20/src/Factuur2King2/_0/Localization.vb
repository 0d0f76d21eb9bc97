' Replaces selected built-in texts of the DevExpress message box, grid filter popup and filter
' editor with Dutch wording. Each localizer lets the base class fill its full default table first,
' then overwrites chosen entries by string id. Ids left untouched keep their default text.
' App.OnStartup installs one instance of each as the active localizer, so these tables apply to
' every control created afterwards.
Imports DevExpress.Xpf.Core
Imports DevExpress.Xpf.Editors
Imports DevExpress.Xpf.Grid

Namespace Factuur2King2._0

Public Class DutchMessageBox
    Inherits DXMessageBoxLocalizer

    Protected Overrides Sub PopulateStringTable()
        ' The base table must be populated first, because each AddString after it replaces the
        ' default entry for the same id. Reversing the order would let the defaults overwrite
        ' these strings.
        MyBase.PopulateStringTable()
        Me.AddString(DXMessageBoxStringId.Cancel, "Annuleren")
        Me.AddString(DXMessageBoxStringId.No, "Nee")
        Me.AddString(DXMessageBoxStringId.Yes, "Ja")
    End Sub
End Class

''' <summary>
''' Covers the grid's filter popup choices (all, blanks, non-blanks) and the names of its date
''' filter groups.
''' </summary>
Public Class DutchFilterGrid
    Inherits GridControlLocalizer

    Protected Overrides Sub PopulateStringTable()
        MyBase.PopulateStringTable()
        Me.AddString(GridControlStringId.PopupFilterAll, "(Alle)")
        Me.AddString(GridControlStringId.PopupFilterBlanks, "(Leeg)")
        Me.AddString(GridControlStringId.PopupFilterNonBlanks, "(Niet leeg)")
        Me.AddString(GridControlStringId.DateFiltering_FilterBySpecificDateFilterName, "Filter op specifieke datum")
        Me.AddString(GridControlStringId.DateFiltering_ShowAllFilterName, "Toon alle datums")
        Me.AddString(GridControlStringId.DateFiltering_LaterThisYearFilterName, "Later dit jaar")
        Me.AddString(GridControlStringId.DateFiltering_EarlierThisYearFilterName, "Eerder dit jaar")
        Me.AddString(GridControlStringId.DateFiltering_PriorToThisYearFilterName, "Vóór dit jaar")
    End Sub
End Class

''' <summary>
''' Covers the filter builder: comparison clause names, group operators, tooltips, and the lookup
''' editor's add, search and close texts.
''' </summary>
Public Class DutchFilterControl
    Inherits EditorLocalizer

    Protected Overrides Sub PopulateStringTable()
        MyBase.PopulateStringTable()
        Me.AddString(EditorStringId.FilterClauseAnyOf, "is één van")
        Me.AddString(EditorStringId.FilterClauseBeginsWith, "begint met")
        Me.AddString(EditorStringId.FilterClauseBetween, "waarde tussen")
        Me.AddString(EditorStringId.FilterClauseBetweenAnd, "en")
        Me.AddString(EditorStringId.FilterClauseContains, "bevat")
        Me.AddString(EditorStringId.FilterClauseDoesNotContain, "bevat niet")
        Me.AddString(EditorStringId.FilterClauseDoesNotEqual, "niet gelijk aan")
        Me.AddString(EditorStringId.FilterClauseEndsWith, "eindigt op")
        Me.AddString(EditorStringId.FilterClauseEquals, "is gelijk aan")
        Me.AddString(EditorStringId.FilterClauseGreater, "is groter dan")
        Me.AddString(EditorStringId.FilterClauseGreaterOrEqual, "is groter of gelijk aan")
        Me.AddString(EditorStringId.FilterClauseIsNotNull, "is niet leeg")
        Me.AddString(EditorStringId.FilterClauseIsNull, "is leeg")
        ' IsNull and IsNullOrEmpty share the same text, as do IsNotNull and IsNotNullOrEmpty at
        ' 394, so users cannot tell these clauses apart by label.
        Me.AddString(EditorStringId.FilterClauseIsNullOrEmpty, "is leeg")
        Me.AddString(EditorStringId.FilterClauseLess, "is minder dan")
        Me.AddString(EditorStringId.FilterClauseLessOrEqual, "is minder of gelijk aan")
        Me.AddString(EditorStringId.FilterClauseLike, "is als")
        Me.AddString(EditorStringId.FilterClauseNoneOf, "is geen van")
        Me.AddString(EditorStringId.FilterClauseNotBetween, "waarde valt niet tussen")
        Me.AddString(EditorStringId.FilterClauseNotLike, "is niet als")
        Me.AddString(EditorStringId.FilterClauseIsNotNullOrEmpty, "is niet leeg")
        Me.AddString(EditorStringId.FilterEmptyValueText, "voer waarde in")
        Me.AddString(EditorStringId.FilterGroupAddCondition, "Voeg regel toe")
        ' The group captions spell out EN/OF (and/or) so the operator words match the group texts
        ' set below.
        Me.AddString(EditorStringId.FilterGroupAddGroup, "Voeg EN/OF groep toe")
        Me.AddString(EditorStringId.FilterGroupAnd, "voldoen aan alle onderstaande regels (EN)")
        Me.AddString(EditorStringId.FilterGroupClearAll, "Regels verwijderen")
        Me.AddString(EditorStringId.FilterGroupNotAnd, "niet voldoen aan alle onderstaande regels (niet EN)")
        Me.AddString(EditorStringId.FilterGroupNotOr, "niet voldoen aan één van de onderstaande regels (niet OF)")
        Me.AddString(EditorStringId.FilterGroupOr, "voldoen aan één van de onderstaande regels (OF)")
        Me.AddString(EditorStringId.FilterGroupRemoveGroup, "Verwijder EN/OF groep")
        Me.AddString(EditorStringId.FilterToolTipNodeRemove, "Verwijder deze regel")
        Me.AddString(EditorStringId.FilterToolTipValueType, "Vergelijk met een waarde / waarde van een ander veld")
        ' Both key tooltips are set to empty text, replacing the defaults.
        Me.AddString(EditorStringId.FilterToolTipKeysAdd, "")
        Me.AddString(EditorStringId.FilterToolTipKeysRemove, "")
        Me.AddString(EditorStringId.FilterToolTipNodeAction, "Acties")
        Me.AddString(EditorStringId.FilterToolTipNodeAdd, "Voeg een nieuwe regel toe aan deze groep")
        Me.AddString(EditorStringId.LookUpAddNew, "Voeg nieuwe waarde toe")
        Me.AddString(EditorStringId.LookUpSearch, "Vul uw zoekterm in")
        Me.AddString(EditorStringId.LookUpClose, "Sluit")
        ' Clear gets its own text here, separate from the filter group's clear-all caption.
        Me.AddString(EditorStringId.Clear, "Leeg maken")
    End Sub
End Class

End Namespace
