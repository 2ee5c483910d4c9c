''' <summary>
''' Offline licensing dialog that shows the machine id and works in one of two modes, expanding an
''' existing licence or registering the product. The constructor picks the mode from the string
''' returned by CheckCurrentLicence, and the mode flag then decides whether RegisterButton_Click
''' validates the pasted code with IsValidDatedKey or with ValidateStoredKey. The dialog closes with
''' OK only when that check succeeds.
''' </summary>
Public Class frmRegisterOffline

    ''' <summary>
    ''' Defaults to True, but the constructor always overwrites it, so the mode is fixed once the
    ''' form has been built.
    ''' </summary>
    Dim bIsExpandLicence As Boolean = True

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.HwidTextBox.Text = AppHost._networkHub.GetMachineId()
        Dim sAction As String = AppHost._networkHub.CheckCurrentLicence()

        ' Only the exact value "register" selects expand mode, and any other value falls through
        ' to product registration.
        If sAction = "register" Then
            Me.Text = "Expand Licence"
            Me.RegisterGroupBox.Text = "Enter your licence info:"
            Me.RegisterLabel.Text = "Please paste your licence code:"
            Me.RegisterButton.Text = "Expand Licence"
            Me.bIsExpandLicence = True
        Else
            Me.Text = "Register Product"
            Me.RegisterGroupBox.Text = "Enter your registration info:"
            Me.RegisterLabel.Text = "Please paste your registration code:"
            Me.RegisterButton.Text = "Register Product"
            Me.bIsExpandLicence = False
        End If
    End Sub

    Private Sub RegisterButton_Click(sender As Object, e As EventArgs) Handles RegisterButton.Click
        If bIsExpandLicence Then
            If AppHost._networkHub.IsValidDatedKey(CodeTextBox.Text) Then
                MsgBox("Licence expanded successfully", MsgBoxStyle.Information)
                Me.DialogResult = Windows.Forms.DialogResult.OK
                Me.Close()
            Else
                MsgBox("Unable to expand licence", MsgBoxStyle.Exclamation)
            End If
        Else
            If AppHost._networkHub.ValidateStoredKey(CodeTextBox.Text) Then
                MsgBox("Certificate registered successfully", MsgBoxStyle.Information)
                Me.DialogResult = Windows.Forms.DialogResult.OK
                Me.Close()
            Else
                MsgBox("Unable to register certificate. Certificate not valid.", MsgBoxStyle.Exclamation)
            End If
        End If

    End Sub

    Private Sub frmRegisterOffline_Load(sender As Object, e As EventArgs) Handles MyBase.Load

    End Sub
End Class
