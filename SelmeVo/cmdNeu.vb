' Declares the controls of a Windows Forms dialog (grid, buttons, combo boxes, check boxes,
' progress bar, print document) and its working fields for data tables, bitmaps and drawing
' surfaces, and implements IMN_Form. On disposal, CleanUp runs first, then the designer container
' is released, and the base form is always disposed last.
Option Strict Off
Option Explicit On

Imports System.Globalization
Imports System.IO.Ports
Imports Microsoft.Office.Interop

Imports RKL_DLL.ROUT
Imports VB = Microsoft.VisualBasic


<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Friend Class cmdNeu
    Inherits System.Windows.Forms.Form
    Implements IMN_Form

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' WithEvents lets event handlers attach to these controls through Handles clauses, and rebinds
    ''' them when a field is assigned a new instance.
    ''' </summary>
    Friend WithEvents Picture1 As System.Windows.Forms.PictureBox
    Friend WithEvents Frame1 As System.Windows.Forms.GroupBox
    Friend WithEvents Grid1 As System.Windows.Forms.DataGridView
    Friend WithEvents cmdBerechnen As System.Windows.Forms.Button
    Friend WithEvents cmdClear As System.Windows.Forms.Button
    Friend WithEvents cmdBeenden As System.Windows.Forms.Button
    Friend WithEvents cmdPrint As System.Windows.Forms.Button
    Friend WithEvents txtProbe As System.Windows.Forms.TextBox
    Friend WithEvents txtInitial As System.Windows.Forms.TextBox
    Friend WithEvents lstVerfahren As System.Windows.Forms.ComboBox
    Friend WithEvents lstUnit As System.Windows.Forms.ComboBox
    Friend WithEvents lstAnzahl As System.Windows.Forms.ComboBox
    Friend WithEvents lblProbe As System.Windows.Forms.Label
    Friend WithEvents lblInitial As System.Windows.Forms.Label
    Friend WithEvents lblErgebnis_1 As System.Windows.Forms.Label
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents cmdLesen As System.Windows.Forms.Button
    Friend WithEvents cmdAbbrechen As System.Windows.Forms.Button
    Friend WithEvents Progress1 As System.Windows.Forms.ProgressBar
    Friend WithEvents PrintDocument1 As Global.System.Drawing.Printing.PrintDocument
    Friend WithEvents chkSimulation As System.Windows.Forms.CheckBox
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents rbtHemmung As System.Windows.Forms.RadioButton
    Friend WithEvents rbtGamma As System.Windows.Forms.RadioButton
    Friend WithEvents Picture2 As System.Windows.Forms.PictureBox
    Friend WithEvents chkMin30 As System.Windows.Forms.CheckBox
    Friend WithEvents chkMin15 As System.Windows.Forms.CheckBox
    Friend WithEvents chkMin5 As System.Windows.Forms.CheckBox
    Friend WithEvents lblErgebnis_2 As System.Windows.Forms.Label
    Friend WithEvents lblErgebnis_3 As System.Windows.Forms.Label
    Friend WithEvents gbEinstellungen As System.Windows.Forms.GroupBox
    Friend WithEvents cmdLoad As System.Windows.Forms.Button
    Friend WithEvents cmdSave As System.Windows.Forms.Button
    Friend WithEvents txtLOT As System.Windows.Forms.TextBox
    Friend WithEvents lblNull As System.Windows.Forms.Label
    Friend WithEvents lblOK As System.Windows.Forms.Label
    Friend WithEvents lblD As System.Windows.Forms.Label
    Friend WithEvents lblMinus As System.Windows.Forms.Label
    Friend WithEvents chkPrintValues As System.Windows.Forms.CheckBox

    Private Const MarginX As Integer = 10
    Private Const MarginY As Integer = 10

    ''' <summary>
    ''' Declared without New, so this list and the data fields below stay Nothing until code assigns
    ''' them; any use before that throws a NullReferenceException.
    ''' </summary>
    Private ProbenListe As List(Of Integer)

    Private LumiRows() As String
    Private dsTox As DataSet
    Private dtTox As DataTable
    Private testdt As DataTable
    Private dtTox2 As DataTable
    Private MyParent As frmDataexport
    Private MyParentForm As frmOnline

    'Stifte für das Zeichnen der LGT-Kurve

    Private bmp_1 As Bitmap
    Private btgr_1 As Graphics
    Private bmp_2 As Bitmap
    Private btgr_2 As Graphics

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Try/Finally makes sure MyBase.Dispose still runs when CleanUp or components.Dispose
        ' throws; the exception still propagates after the base disposal.
        Try
            If disposing Then
                ' Runs only on explicit disposal (disposing True), not on the finalizer path,
                ' where the managed objects CleanUp might touch may already have been collected.
                Call CleanUp()
            End If
            ' components is Nothing when no container-based components were created, so the check
            ' prevents a NullReferenceException.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            ' The base call releases the window handle and the child controls, so it must come
            ' after the form's own cleanup, which may still use them.
            MyBase.Dispose(disposing)
        End Try
    End Sub

End Class
