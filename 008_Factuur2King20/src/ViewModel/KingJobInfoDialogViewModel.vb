' Backs a dialog where the settings of a job are edited and checked: number, description, import
' type, file, log and error file names, and a job log flag. Each setter stores the value and
' raises a change notice, so WPF bindings refresh and query IDataErrorInfo again. The indexer
' checks one property by name, or all of them when the name is blank; Error uses that second form
' to build its summary. The dialog takes its buttons from DialogCommands, which here holds one
' close button whose Id reports how the dialog ended.
Imports System.ComponentModel
Imports System.Text
Imports System.Windows
Imports DevExpress.Mvvm
Imports PortalModel


Namespace ViewModel

    Public Class KingJobInfoDialogViewModel
        Inherits ViewModelBase
        Implements IDataErrorInfo

        Private _Jobnumber As String
        Private _JobDescription As String
        Private _ImportType As String
        Private _MakeJoblog As Boolean
        Private _Filename As String
        Private _LogFilename As String
        Private _ErrorFilename As String

        Public Property Jobnumber() As String
            Get
                Return _Jobnumber
            End Get
            Set(value As String)
                ' The field is assigned before SetProperty runs, so SetProperty sees the value as
                ' unchanged. The change notice for bindings therefore comes from the
                ' RaisePropertyChanged call that follows, and the other setters repeat this
                ' pattern.
                _Jobnumber = value
                SetProperty(_Jobnumber, value, Function() Jobnumber)
                RaisePropertyChanged()
            End Set
        End Property

        Public Property JobDescription() As String
            Get
                Return _JobDescription
            End Get
            Set(value As String)
                _JobDescription = value
                SetProperty(_JobDescription, value, Function() JobDescription)
                RaisePropertyChanged()
            End Set
        End Property

        Public Property ImportType() As String
            Get
                Return _ImportType
            End Get
            Set(value As String)
                _ImportType = value
                SetProperty(_ImportType, value, Function() ImportType)
                RaisePropertyChanged()
            End Set
        End Property

        Public Property MakeJoblog() As Boolean
            Get
                Return _MakeJoblog
            End Get
            Set(value As Boolean)
                _MakeJoblog = value
                SetProperty(_MakeJoblog, value, Function() MakeJoblog)
                RaisePropertyChanged()
            End Set
        End Property

        Public Property Filename() As String
            Get
                Return _Filename
            End Get
            Set(value As String)
                _Filename = value
                SetProperty(_Filename, value, Function() Filename)
                RaisePropertyChanged()
            End Set
        End Property

        Public Property LogFilename() As String
            Get
                Return _LogFilename
            End Get
            Set(value As String)
                _LogFilename = value
                SetProperty(_LogFilename, value, Function() LogFilename)
                RaisePropertyChanged()
            End Set
        End Property

        Public Property ErrorFilename() As String
            Get
                Return _ErrorFilename
            End Get
            Set(value As String)
                _ErrorFilename = value
                SetProperty(_ErrorFilename, value, Function() ErrorFilename)
                RaisePropertyChanged()
            End Set
        End Property

        ''' <summary>
        ''' Passes Nothing to the indexer, so every check runs and the result gathers all failing
        ''' fields.
        ''' </summary>
        ReadOnly Property [Error] As String Implements System.ComponentModel.IDataErrorInfo.Error
            Get
                Return Item(Nothing)
            End Get
        End Property

        ''' <summary>
        ''' WPF passes the bound property name here, so only that field's check runs. Every check
        ''' adds the same message when its field is Nothing, empty or only whitespace.
        ''' </summary>
        ReadOnly Property Item(columnName As String) As String Implements System.ComponentModel.IDataErrorInfo.Item
            Get
                Dim message As New StringBuilder
                If String.IsNullOrWhiteSpace(columnName) Or columnName = "Jobnumber" Then
                    If String.IsNullOrWhiteSpace(Jobnumber) Then message.Append("Verplicht veld mag niet leeg zijn" & vbNewLine)
                End If
                If String.IsNullOrWhiteSpace(columnName) Or columnName = "JobDescription" Then
                    If String.IsNullOrWhiteSpace(JobDescription) Then message.Append("Verplicht veld mag niet leeg zijn" & vbNewLine)
                End If
                If String.IsNullOrWhiteSpace(columnName) Or columnName = "ErrorFilename" Then
                    If String.IsNullOrWhiteSpace(ErrorFilename) Then message.Append("Verplicht veld mag niet leeg zijn" & vbNewLine)
                End If
                If String.IsNullOrWhiteSpace(columnName) Or columnName = "Filename" Then
                    If String.IsNullOrWhiteSpace(Filename) Then message.Append("Verplicht veld mag niet leeg zijn" & vbNewLine)
                End If
                If String.IsNullOrWhiteSpace(columnName) Or columnName = "ImportType" Then
                    If String.IsNullOrWhiteSpace(ImportType) Then message.Append("Verplicht veld mag niet leeg zijn" & vbNewLine)
                End If
                If String.IsNullOrWhiteSpace(columnName) Or columnName = "LogFilename" Then
                    If String.IsNullOrWhiteSpace(LogFilename) Then message.Append("Verplicht veld mag niet leeg zijn" & vbNewLine)
                End If
                ' For the Boolean flag, False counts as an empty field, so the form stays in error
                ' until the job log option is set. For example, Error with a blank Jobnumber and
                ' MakeJoblog False returns two message lines.
                If (String.IsNullOrWhiteSpace(columnName) Or columnName = "MakeJoblog") And MakeJoblog = False Then
                    message.Append("Verplicht veld mag niet leeg zijn" & vbNewLine)
                End If
                ' Nothing, not an empty string, signals no error, so the bound control shows no
                ' error marker.
                If message.Length = 0 Then Return Nothing
                Return message.Remove(message.Length - 1, 1).ToString()
            End Get
        End Property

        ''' <summary>
        ''' The dialog builds its buttons from this list.
        ''' </summary>
        Property DialogCommands As New List(Of UICommand)
        Protected Property RegisterUICommand() As UICommand
        Protected Property CancelUICommand() As UICommand

        Public Sub New()
            ' The dialog returns Id = MessageBoxResult.OK when this button closes it, and
            ' IsDefault lets Enter trigger it.
            RegisterUICommand = New UICommand() With {
                .Caption = "Sluit scherm",
                .Command = New DelegateCommand(Of CancelEventArgs)(Sub(param) OnRegisterCommandExecute(param), Function(param) OnRegisterCommandCanExecute(param)),
                .IsDefault = True,
                .Id = MessageBoxResult.OK
                }
            DialogCommands.Add(RegisterUICommand)
        End Sub

        ''' <summary>
        ''' Does nothing, so this button only ends the dialog.
        ''' </summary>
        Private Sub OnRegisterCommandExecute(ByVal parameter As CancelEventArgs)
        End Sub
        ''' <summary>
        ''' Always True, so the close button stays enabled even while the indexer reports errors.
        ''' </summary>
        Private Function OnRegisterCommandCanExecute(ByVal parameter As CancelEventArgs) As Boolean
            Return True
        End Function
    End Class

End Namespace
