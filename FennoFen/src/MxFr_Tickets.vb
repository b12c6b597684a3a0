' Lets the user choose whether tickets go to a printer, and which installed printer, and stores
' that choice as the IMPRESORA entry of the configuration file FileConf. On load, the form fills
' the printer list, reads the stored entry and sets the yes/no radio buttons and the list to match
' it. Saving first checks the selection with ValidaDatos and then writes an empty string or the
' printer name. The radio buttons turn the list on or off, and button images change on hover.
Option Strict Off
Option Explicit On
Imports MxStdBioSign
Public Class MxFr_Tickets

    Public Sub New()
        MyBase.New()

        'Llamada necesaria para el Diseñador de Windows Forms.
        InitializeComponent()

        'Agregue cualquier inicialización después de la llamada a InitializeComponent()

    End Sub

    ''' <summary>
    ''' Created in the Load handler, then used again by btnGrabar_Click to write the entry, so
    ''' saving relies on the form having loaded.
    ''' </summary>
    Dim oStdBiosign As MxCL_ConfXML


    Private Sub MxFr_Tickets_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        oStdBiosign = New MxCL_ConfXML(FileConf)
        ddlImpresora.Enabled = False

        ' The list must be filled before the SelectedIndex = 0 assignments below, and before
        ' rbnno_CheckedChanged can run, because on an empty list index 0 is out of range.
        ddlImpresoras()

        Dim VarImpresora As String
        VarImpresora = oStdBiosign.ExtraerValoresXML(FileConf, "IMPRESORA")

        ' If the entry is missing or empty, "No" is chosen and the placeholder is selected.
        ' Otherwise the stored name is selected by matching it against the list items.
        If VarImpresora = Nothing Or VarImpresora = "" Then
            rbnno.Checked = True
            rbnsi.Checked = False
            ddlImpresora.SelectedIndex = 0

        Else
            rbnno.Checked = False
            rbnsi.Checked = True
            ddlImpresora.SelectedItem = VarImpresora

        End If


    End Sub

    ''' <summary>
    ''' Item 0 is always the "No Seleccionado" placeholder, so installed printers start at index 1.
    ''' Other methods treat index 0 as meaning that no printer is chosen.
    ''' </summary>
    Sub ddlImpresoras()
        ' Llena lista de impresoras disponibles
        Dim indexpre As Integer
        Dim printerName As String
        Dim defaultPrinter As New System.Drawing.Printing.PrintDocument()
        indexpre = 0
        Dim sDefaultPrinter As String = defaultPrinter.PrinterSettings.PrinterName
        ddlImpresora.Items.Add("No Seleccionado")
        For Each printerName In System.Drawing.Printing.PrinterSettings.InstalledPrinters
            ddlImpresora.Items.Add(printerName.ToString())

        Next
    End Sub

    Private Sub rbnsi_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbnsi.CheckedChanged
        ddlImpresora.Enabled = True

    End Sub

    ''' <summary>
    ''' Choosing "No" disables the list and resets it to the placeholder, so a later save writes an
    ''' empty entry.
    ''' </summary>
    Private Sub rbnno_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbnno.CheckedChanged
        ddlImpresora.Enabled = False
        ddlImpresora.SelectedIndex = 0

    End Sub

    ''' <summary>
    ''' Each button has a normal and a hover image: btnGrabar uses 4 and 5, and btnCancelar uses 2
    ''' and 3.
    ''' </summary>
    Private Sub btnGrabar_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnGrabar.MouseLeave

        btnGrabar.Image = ImgListBotons.Images(4)

    End Sub

    Private Sub btnGrabar_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles btnGrabar.MouseMove

        btnGrabar.Image = ImgListBotons.Images(5)

    End Sub

    Private Sub btnCancelar_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles btnCancelar.MouseMove

        btnCancelar.Image = ImgListBotons.Images(3)

    End Sub

    Private Sub btnCancelar_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCancelar.MouseLeave

        btnCancelar.Image = ImgListBotons.Images(2)

    End Sub

    Private Sub btnGrabar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGrabar.Click

        If (ValidaDatos()) Then

            Dim strImpresora As String

            ' The placeholder maps to an empty string, which the Load handler reads back as "No".
            If ddlImpresora.SelectedIndex = 0 Then
                strImpresora = ""
            Else
                strImpresora = ddlImpresora.SelectedItem
            End If

            oStdBiosign.GrabaValoresXML(FileConf, "IMPRESORA", strImpresora)
            Me.Close()

        End If

    End Sub

    ''' <summary>
    ''' Returns False and shows an error when "Yes" is checked but the list is at the placeholder
    ''' (index 0) or has nothing selected (-1). Any other state passes.
    ''' </summary>
    Private Function ValidaDatos()


        Dim intRes As Boolean = True

        If rbnsi.Checked = True And ddlImpresora.SelectedIndex <= 0 Then
            MsgBox("Error - Olvido Seleccionar la Impresora", MsgBoxStyle.Critical, )
            intRes = False

        End If

        Return intRes

    End Function

    Private Sub btnCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancelar.Click
        Me.Close()

    End Sub

End Class
