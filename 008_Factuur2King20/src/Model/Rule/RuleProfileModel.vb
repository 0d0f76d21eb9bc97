' Rule profile model that adds nothing to the RuleProfileViewModel it inherits.
Imports SELVINIA.Common.ViewModel

Namespace Model.Rule

    Public Class RuleProfileModel
        Inherits RuleProfileViewModel


    End Class
End Namespace
