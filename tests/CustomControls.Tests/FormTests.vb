Imports Library

''' <summary>
''' The program's screens: captions on Load and HasError over every control.
''' </summary>
Public Class FormTests

    ''' <summary>
    ''' frmGrid puts txtName inside pnlMain to test nested controls. lblName is the only control
    ''' that brings its own tag.
    ''' </summary>
    Private Class frmGrid
        Inherits CustomControls.Form
        Public ReadOnly btnSave As New CustomControls.Button With {.Name = "btnSave", .Text = "designer"}
        Public ReadOnly lblName As New CustomControls.Label With {.Name = "lblName", .Tag = "OWN"}
        Public ReadOnly pnlMain As New CustomControls.Panel
        Public ReadOnly txtName As New CustomControls.Textbox With {.Name = "txtName", .Mandatory = True}
        Public ReadOnly numQty As New CustomControls.NumericEdit With {.Name = "numQty"}
        Public Sub New()
            Me.Name = "frmGrid"
            Me.InstanceTag = "INST"
            pnlMain.Controls.Add(txtName)
            Me.Controls.AddRange(New Control() {btnSave, lblName, pnlMain, numQty})
        End Sub
    End Class

    ''' <summary>
    ''' Loading the form on Show gives every untagged control, and the form itself, the InstanceTag
    ''' "INST". lblName keeps "OWN". The captions found under those tags replace the designer texts.
    ''' </summary>
    <Fact>
    Public Sub Load_FillsTagsAndLoadsCaptions()
        Dim frm As New frmGrid
        frm.Show()
        frm.Close()
        Assert.Equal(New String() {"INST", "OWN", "INST"}, {CStr(frm.btnSave.Tag), CStr(frm.lblName.Tag), CStr(frm.Tag)})
        Assert.Equal(New String() {"Keep", "Own tag", "Orders"}, {frm.btnSave.Text, frm.lblName.Text, frm.Text})

        ' With FillCaption off, Load neither tags the controls nor loads captions.
        Dim loPlain As New frmGrid With {.FillCaption = False}
        loPlain.Show()
        loPlain.Close()
        Assert.Equal("designer", loPlain.btnSave.Text)
        Assert.Null(loPlain.btnSave.Tag)
    End Sub

    ''' <summary>
    ''' The mandatory, empty txtName sits inside pnlMain and still makes HasError true. numQty only
    ''' counts once it is made mandatory, and it counts again until it has text.
    ''' </summary>
    <Fact>
    Public Sub HasError_LooksAtControlsAtAnyDepth()
        Dim frm As New frmGrid
        Assert.True(frm.HasError())
        frm.txtName.Text = "Ann"
        Assert.False(frm.HasError())
        frm.numQty.Mandatory = True
        Assert.True(frm.HasError())
        frm.numQty.Text = "3"
        Assert.False(frm.HasError())
    End Sub

End Class
