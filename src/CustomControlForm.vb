Imports System.Windows.Forms

Public Class CustomControlForm

    ''' <summary>
    ''' -1 means no rebind is pending; 0 to 15 index CUSTOM_KEY and Globals.CustomKey.
    ''' </summary>
    Public keyAssigning As Integer = -1 'which key is being rebound

    Private Sub OKButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OKButton.Click
        My.Forms.Gentrieve_Startup.SaveControls()
        Me.Close()
    End Sub

    'when a custom key is clicked to reassign it
    Public Sub AssignNewKey(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim clickedButton As InputButton = sender
        For i As Integer = 0 To 15
            ' Names are compared lowercased, matching the lowercased names given in the Load
            ' handler.
            If CType(i, CUSTOM_KEY).ToString.ToLower = clickedButton.Name.ToLower Then
                keyAssigning = i
                clickedButton.Text = "PRESS KEY"
                Exit For
            End If
        Next
    End Sub

    'this is not a fully functioning Windows Forms KeyConverter
    'it is a nice WAY around it.
    'it just returns cleaner strings for some keys when it is easy to just clean them up
    Public Function GetBetterName(ByVal badName As String) As String
        ' Any name not listed here is returned unchanged.
        Select Case badName
            Case "Oem7"   'dictates " key
                Return "OemQuotes"
            Case "Oem1" 'dictates ; key
                Return "OemSemicolon"
            Case "Oem2" 'dictates / key
                Return "OemQuestion"
            Case "Oem3" 'dictates ` key
                Return "Oemtilde"
            Case "Oem4" 'dictates [ key
                Return "OemOpenBrackets"
            Case "Oem5" 'dictates \ key
                Return "OemPipe"
            Case "Oem6" 'dictates ] key
                Return "OemCloseBrackets"
            Case "Oem102" 'dictates \ key when on LShift, it seems
                Return "OemBackslash"
        End Select
        Return badName
    End Function

    'this cleans up and prints out nice strings for all keys to 
    'display in labels onscreen
    'it references the current custom array of keys
    Public Sub PopulateCurrentKeys()
        For Each ctrl As Control In Me.Controls
            If TypeOf (ctrl) Is InputButton Then 'just update the InputButtons
                Dim k As InputButton = ctrl
                For i As Integer = 0 To 15
                    'find the button that our key i references
                    If k.Name.ToLower = CType(i, CUSTOM_KEY).ToString.ToLower Then
                        'assign the button the current key at i
                        k.Text = GetBetterName(CType(Globals.CustomKey(i), Keys).ToString)
                    End If
                Next
            End If
        Next
    End Sub

    'changes all keys to default settings
    Private Sub ResetButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ResetButton.Click
        SetDefaultKeys()
        ' Repaint so the buttons show the new preset.
        PopulateCurrentKeys()
    End Sub

    'self explanatory
    Private Sub CustomControlForm_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        If keyAssigning > -1 Then 'do we want to assign a key right now?
            ' Escape cancels the rebind and keeps the old key; the repaint below still replaces
            ' the PRESS KEY text.
            If Not e.KeyCode = Keys.Escape Then  'unless it's the escape key - that handled the resume
                Globals.CustomKey(keyAssigning) = e.KeyCode
            End If
            PopulateCurrentKeys()
            keyAssigning = -1 'assigning key is done
            ' KeyPreview is on, so the form sees the key first; marking it handled stops it
            ' reaching the button.
            e.Handled = True
        End If
    End Sub

    Private Sub CustomControlForm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'create input buttons corresponding to each control
        For i As Integer = 0 To 15
            Dim k As New InputButton
            'move this far in the x direction AND down 3 pixels more than the height of the button multiplied by how far it is in the list (this places buttons in line)
            k.Location = New Point(Label1.Location.X + Label1.Size.Width + 5, 3 + (i * 26))
            k.Size = New Size(100, 23)
            k.ForeColor = Color.Black
            k.BackColor = Color.LightGray
            k.TabStop = False
            ' The lowercased enum name is the only link between a button and its key slot.
            k.Name = CType(i, CUSTOM_KEY).ToString.ToLower
            Me.Controls.Add(k)
        Next
    End Sub

    'sets metroid keys
    Private Sub SuperMetroidKeys_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SuperMetroidKeys.Click
        SetMetroidKeys()
        PopulateCurrentKeys()
    End Sub

    'sends you to the download location for JoyToKey
    Private Sub LinkLabel1_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkLabel1.LinkClicked
        Dim address As String = "https://downloads.example/Gentrieve/jtk374en.zip"
        'on Unix the address goes to the desktop's opener
        If Environment.OSVersion.Platform = PlatformID.Unix Then System.Diagnostics.Process.Start("xdg-open", address) Else System.Diagnostics.Process.Start(address)
    End Sub
End Class
