Imports System.Reflection

''' <summary>
''' Starts the program's main window as the program does, and reaches its private members.
''' </summary>
Friend Module MainWindow
    Private Const Hidden As BindingFlags = BindingFlags.NonPublic Or BindingFlags.Instance

    ''' <summary>
    ''' Shows a new frmMain on the UI thread with Args as the program's command line.
    ''' </summary>
    Function StartMain(ParamArray Args() As String) As frmMain
        Return OnUI(Function()
                        GetType(ApplicationServices.ConsoleApplicationBase).GetProperty("InternalCommandLine", Hidden).SetValue(Global.yRead3.My.MyProject.Application, New ObjectModel.ReadOnlyCollection(Of String)(Args), Nothing)
                        Dim F As New frmMain
                        F.Show()
                        Return F
                    End Function)
    End Function

    ''' <summary>
    ''' A private field; a WithEvents field is stored under its name with a leading underscore.
    ''' </summary>
    Function Field(ByVal Owner As Object, ByVal Name As String) As Object
        Return If(Owner.GetType.GetField(Name, Hidden), Owner.GetType.GetField("_" & Name, Hidden)).GetValue(Owner)
    End Function

    Sub CallPrivate(ByVal Owner As Object, ByVal Name As String, ParamArray Args() As Object)
        OnUI(Sub() Owner.GetType.GetMethod(Name, Hidden).Invoke(Owner, Args))
    End Sub

    ''' <summary>
    ''' The words that the speech engine reports as spoken from now on.
    ''' </summary>
    Function SpokenWords(ByVal Main As frmMain) As List(Of String)
        Dim Words As New List(Of String)
        Dim Talker As LibLorbeto.SJSpeech.clsTalker = Field(Main, "Talker")
        AddHandler Talker.SpeakingWord, Sub(Pos, Length, Word) SyncLockAdd(Words, Word)
        Return Words
    End Function

    Private Sub SyncLockAdd(ByVal Words As List(Of String), ByVal Word As String)
        SyncLock Words
            Words.Add(Word)
        End SyncLock
    End Sub

    Function DataFile(ByVal Name As String) As String
        Return Path.Combine(Global.yRead3.modGlobals.DataPath, Name)
    End Function
End Module
