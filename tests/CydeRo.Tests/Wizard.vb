Imports System.Collections.ObjectModel
Imports System.Diagnostics
Imports System.Reflection

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

' Drives the activation wizard as a user would: starts it with a command line, clicks its
' links and buttons, and reads and dismisses each message box and answers each file dialog
' so that no test blocks.
Public Class Wizard
    Implements IDisposable

    Public ReadOnly Window As CydeRo.SkeyValidation
    Public ReadOnly Messages As New List(Of String)
    ' The path that the next save or open dialog is answered with
    Public FileAnswer As String
    Private WithEvents answerer As New Timer With {.Interval = 50}

    Public Sub New(ByVal argument As String)
        ' As the program starts: My.Application takes the command line, where SkeyValidation_Load
        ' reads it, and creates the main form
        Dim myProject As Type = GetType(CydeRo.SkeyValidation).Assembly.GetType("CydeRo.My.MyProject")
        Dim app As ApplicationServices.WindowsFormsApplicationBase = myProject.GetProperty("Application", BindingFlags.Static Or BindingFlags.NonPublic).GetValue(Nothing)
        GetType(ApplicationServices.ConsoleApplicationBase).GetProperty("InternalCommandLine", BindingFlags.Instance Or BindingFlags.NonPublic).SetValue(app, New ReadOnlyCollection(Of String)({argument}))
        app.GetType().GetMethod("OnCreateMainForm", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(app, Nothing)
        Window = GetType(ApplicationServices.WindowsFormsApplicationBase).GetProperty("MainForm", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(app)
        ' The window manager activates the new window, and SkeyValidation_Activated checks the argument
        Dim activated As Boolean
        AddHandler Window.Activated, Sub() activated = True
        Window.Show()
        Dim waited As Stopwatch = Stopwatch.StartNew()
        Do Until activated OrElse waited.ElapsedMilliseconds > 5000
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        Loop
    End Sub

    Public Function Find(Of T As Control)(ByVal name As String) As T
        Return CType(Window.Controls.Find(name, True)(0), T)
    End Function

    Public Sub Fill(ByVal ParamArray nameAndText() As String)
        For i As Integer = 0 To nameAndText.Length - 1 Step 2
            Find(Of TextBox)(nameAndText(i)).Text = nameAndText(i + 1)
        Next
    End Sub

    Public Sub ClickLink(ByVal name As String)
        Dim link As LinkLabel = Find(Of LinkLabel)(name)
        GetType(LinkLabel).GetMethod("OnLinkClicked", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(link, {New LinkLabelLinkClickedEventArgs(link.Links(0))})
        Application.DoEvents()
    End Sub

    ' Clicks a button and returns the messages that it showed
    Public Function Click(ByVal name As String) As List(Of String)
        Messages.Clear()
        answerer.Start()
        Find(Of Button)(name).PerformClick()
        answerer.Stop()
        Application.DoEvents()
        Return New List(Of String)(Messages)
    End Function

    Private Sub Answer(ByVal sender As Object, ByVal e As EventArgs) Handles answerer.Tick
        For Each open As Form In Application.OpenForms.Cast(Of Form)().ToList()
            If Not open.Visible Then Continue For
            Select Case open.GetType().Name
                Case "MessageBoxForm"
                    Messages.Add(CStr(Field(open, "msgbox_text")))
                    open.DialogResult = DialogResult.OK
                Case "DialogForm"
                    Dim dialog As Object = Field(open, "owner")
                    CType(Field(dialog, "fileNameComboBox"), ComboBox).Text = FileAnswer
                    CType(Field(dialog, "openSaveButton"), Button).PerformClick()
            End Select
        Next
    End Sub

    Private Shared Function Field(ByVal owner As Object, ByVal name As String) As Object
        Dim type As Type = owner.GetType()
        Dim found As FieldInfo = type.GetField(name, BindingFlags.Instance Or BindingFlags.NonPublic)
        Do While found Is Nothing
            type = type.BaseType
            found = type.GetField(name, BindingFlags.Instance Or BindingFlags.NonPublic)
        Loop
        Return found.GetValue(owner)
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        answerer.Dispose()
        Window.Dispose()
    End Sub

End Class
