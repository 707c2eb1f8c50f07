''' <summary>
''' Loads a sample VBScript into TextBox1 and runs its Main procedure when Button1 is clicked. Each
''' run builds a new script engine, exposes the form's Wert_Test member and a new Class_Script
''' instance to the script, then adds and runs the code. Errors from the script appear in a message
''' box.
''' </summary>
Public Class Form_Scriptcontrol

    Private Sub Form_Scriptcontrol_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.Text = "Testform <Verwendung Microsoft Script Control>"
        Me.CenterToScreen()

        Dim Skripttext As String
        ' The sample sets Bezeichnung and then calls both subs, so each message box starts with
        ' "Testzeile".
        Skripttext = "Sub Main" & System.Environment.NewLine & System.Environment.NewLine & _
        "       Script.Bezeichnung=""Testzeile""" & System.Environment.NewLine & System.Environment.NewLine & _
        "       Script.TestSub" & System.Environment.NewLine & System.Environment.NewLine & _
        "       Script.TestSubSingle(Wert_Test)" & System.Environment.NewLine & System.Environment.NewLine & _
        "End Sub"
        Me.TextBox1.Text = Skripttext
    End Sub


    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        RunScript(Me.TextBox1.Text, "Main")
    End Sub

    Private Sub RunScript(ByVal Script As String, ByVal ProcedureName As String)

        ' Run a script procedure by calling a function in the MSScriptControl dll
        Try
            ' Initialise the scriptControl to run VBScript - you can choose other languages if desired
            Dim scriptControl As New MSScriptControl.ScriptControlClass
            ' A new instance per run, so a Bezeichnung set in one run is gone in the next.
            Dim obj_Script As New Class_Script

            ' Set the language
            scriptControl.Language = "VBScript"

            ' Add object to the script control engine
            scriptControl.AddObject("Wert_Test", Me.Wert_Test, False)
            ' Scripts must reach members through the registered name, as "Script.TestSub", because
            ' False keeps them out of the global namespace.
            scriptControl.AddObject("Script", obj_Script, False)

            ' Add the script code
            scriptControl.AddCode(Script)

            ' Now run the Script
            scriptControl.Run(ProcedureName)
        Catch ex As Exception
            ' Syntax errors from AddCode and runtime errors from Run both end up here.
            MessageBox.Show(ex.Message.ToString, "Info")
        End Try

    End Sub

End Class

''' <summary>
''' COM visibility lets the script engine call this class's public members.
''' </summary>
<System.Runtime.InteropServices.ComVisible(True)> _
Public Class Class_Script

    Private m_Nummer As Single
    Public Property Nummer() As Single
        Get
            Return m_Nummer
        End Get
        Set(ByVal value As Single)
            m_Nummer = value
        End Set
    End Property

    Private m_Bezeichnung As String
    Public Property Bezeichnung() As String
        Get
            Return m_Bezeichnung
        End Get
        Set(ByVal value As String)
            m_Bezeichnung = value
        End Set
    End Property

    Public Sub TestSub()
        ' Shows an empty message if the script never set Bezeichnung.
        MsgBox(Me.m_Bezeichnung)
    End Sub

    Public Sub TestSubSingle(ByVal Wert As Single)
        MsgBox(Me.m_Bezeichnung & " " & Wert)
    End Sub

End Class
