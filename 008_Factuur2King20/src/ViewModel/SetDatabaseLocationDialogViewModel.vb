' Backs a dialog for choosing the database folder. The path comes either from a folder picker or
' from the application's own directory. Every assignment to DatabaseLocation raises a change
' notification and is passed on to the SetDatabaseLocationDialog instance.
Imports System.Windows.Input
Imports DevExpress.Mvvm
Imports System.Windows.Forms

Namespace ViewModel
    Public Class SetDatabaseLocationDialogViewModel
        Inherits ViewModelBase

        ''' <summary>
        ''' Shared, so a single picker serves all instances and keeps its last selected path between
        ''' openings.
        ''' </summary>
        Public Shared setDatabaseLocation As FolderBrowserDialog = New FolderBrowserDialog()


        Private _databaselocation As String
        Public Property DatabaseLocation As String
            Get
                Return _databaselocation
            End Get
            Set(value As String)
                SetProperty(_databaselocation, value, Function() DatabaseLocation)
                Dim x = SetDatabaseLocationDialog.GetInstance
                x.DatabaseLocation = value

            End Set
        End Property
        Private _SelectFolderCommand As ICommand
        Public Overloads ReadOnly Property SelectFolderCommand As ICommand
            Get

                If _SelectFolderCommand Is Nothing Then
                    _SelectFolderCommand = New DelegateCommand(AddressOf SelectFolderCommand_Execute)
                End If

                Return _SelectFolderCommand
            End Get
        End Property

        Private Sub SelectFolderCommand_Execute()
            ' Only an OK result changes the location; cancelling the picker leaves the previous
            ' value in place.
            Dim folderresult As DialogResult = setDatabaseLocation.ShowDialog()

            If folderresult = DialogResult.OK Then
                DatabaseLocation = setDatabaseLocation.SelectedPath
            End If
        End Sub
        Private _SetInstallFolderCommand As ICommand
        Public Overloads ReadOnly Property SetInstallFolderCommand As ICommand
            Get

                If _SetInstallFolderCommand Is Nothing Then
                    _SetInstallFolderCommand = New DelegateCommand(AddressOf SetInstallFolderCommand_Execute)
                End If

                Return _SetInstallFolderCommand
            End Get
        End Property

        Private Sub SetInstallFolderCommand_Execute()
            ' Goes through the property setter, so this value also reaches the dialog instance.
            DatabaseLocation = My.Application.Info.DirectoryPath
        End Sub

    End Class
End Namespace
