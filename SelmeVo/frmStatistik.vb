' Declares the designer half of a Windows Forms form that shows regression statistics: its
' disposal override, its controls wired through WithEvents, and the mutable and ReadOnly state
' that the partial class shares. Disposal calls CleanUp before the designer container and the base
' form release their resources, and does so only on explicit disposal. Array, pen, table and
' culture fields begin as Nothing or are fixed at construction, so any code that reads them relies
' on that setup having run first.
Imports System.Math
Imports System.Text
Imports Microsoft.Office.Interop
Imports System.Globalization
Imports CheckBox = System.Windows.Forms.CheckBox
Imports MessageBox = System.Windows.Forms.MessageBox

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Friend Class frmStatistik
    Inherits System.Windows.Forms.Form
    Implements IMN_Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' CleanUp runs only when disposing is True. It runs before components is disposed, so the
        ' designer-owned objects still exist while it works. On the finalizer path, where
        ' disposing is False, only the base Dispose runs.
        If disposing Then
            CleanUp()
        End If
        ' components stays Nothing when no designer component needed a container, so the Nothing
        ' check prevents a NullReferenceException.
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        ' The base Dispose runs last, whatever the value of disposing.
        MyBase.Dispose(disposing)
    End Sub

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' WithEvents lets Handles clauses bind event handlers to these fields. Assigning a new object
    ''' to one of them moves those handlers to the new object.
    ''' </summary>
    Friend WithEvents GroupBox1 As GroupBox
    Friend WithEvents Label1 As Label
    Friend WithEvents lstAnzahl As ComboBox
    Friend WithEvents Grid1 As DataGridView
    Friend WithEvents cmdLöschen As Button
    Friend WithEvents GroupBox2 As GroupBox
    Friend WithEvents lstReg As ComboBox
    Friend WithEvents lstEinheit As ComboBox
    Friend WithEvents lstWellenlänge As ComboBox
    Friend WithEvents optBlind As RadioButton
    Friend WithEvents optWater As RadioButton
    Friend WithEvents GroupBox3 As GroupBox
    Friend WithEvents cmdBeenden As Button
    Friend WithEvents cmdAbbrechen As Button
    Friend WithEvents cmdDrucken As Button
    Friend WithEvents cmdMessen As Button
    Friend WithEvents GroupBox4 As GroupBox
    Friend WithEvents Picture1 As PictureBox
    Friend WithEvents lblR2 As Label
    Friend WithEvents lblVa As Label
    Friend WithEvents lblF4 As Label
    Friend WithEvents lblF3 As Label
    Friend WithEvents lblF2 As Label
    Friend WithEvents lblF1 As Label
    Friend WithEvents lblF0 As Label
    Friend WithEvents PrintDocument1 As System.Drawing.Printing.PrintDocument
    Friend WithEvents txtF0 As TextBox
    Friend WithEvents txtFormel As TextBox
    Friend WithEvents Label2 As Label
    Friend WithEvents lblNewCuvette As Label
    Friend WithEvents lstKüvette As ComboBox
    Friend WithEvents cmdSaveToFile As Button
    Friend WithEvents cmdLoadFromFile As Button
    Friend WithEvents chkNull As CheckBox
    Friend WithEvents Label3 As Label
    Friend WithEvents lstAlpha As ComboBox
    Friend WithEvents lblPos As Label
    Friend WithEvents ToolTip1 As ToolTip
    ''' <summary>
    ''' A Windows Forms Timer raises Tick on the UI thread, so its handler can touch these controls
    ''' directly.
    ''' </summary>
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents chkGitter As CheckBox
    Friend WithEvents chkSchnittpunkt As CheckBox
    Friend WithEvents txtBemerkung As TextBox
    Friend WithEvents lblBemerkung As Label
    Friend WithEvents Label5 As Label
    Friend WithEvents txtMethodenname As TextBox
    Friend WithEvents lblMethodenName As Label
    Friend WithEvents cmdSuchen As Button
    Friend WithEvents lblGerät As Label
    Friend WithEvents cmdDIN As System.Windows.Forms.Button

#Region "Member Variables"

    Private MyParent As frmDataexport
    Private StartIndex As Int32
    Private OldListIndex As Int32

    ''' <summary>
    ''' ReadOnly fixes only the reference, which must be assigned in an initializer or the
    ''' constructor. Rows and columns can still be changed later.
    ''' </summary>
    Private ReadOnly dt As DataTable
    Private dr As DataRow

    Private RegRechner As clsRegression

    Private bmp As Drawing.Bitmap
    Private btgr As Graphics
    ''' <summary>
    ''' These ReadOnly pens cannot be replaced after construction, though their properties can still
    ''' change. Pen is IDisposable.
    ''' </summary>
    Private ReadOnly BStift As Drawing.Pen
    Private ReadOnly GStift As Drawing.Pen
    Private ReadOnly SStift As Drawing.Pen
    Private ReadOnly R1Stift As Drawing.Pen
    Private ReadOnly R2Stift As Drawing.Pen
    Private ReadOnly GreyStift As Drawing.Pen

    Private ReadOnly CI As CultureInfo

    ''' <summary>
    ''' Boolean fields start as False until code sets them.
    ''' </summary>
    Private LoadIsReady As Boolean
    Private TableIsFilled As Boolean
    Private TableIsFixed As Boolean
    Private IsCalculated As Boolean
    Private NullRechnen As Boolean
    Private IsActivated As Boolean
    Private IsShown As Boolean
    Private IstAbbruch As Boolean
    ''' <summary>
    ''' Being ReadOnly, this flag keeps whatever the constructor gave it, or False if the
    ''' constructor never set it.
    ''' </summary>
    Private ReadOnly IstZweiNull As Boolean
    Private NoCuvTest As Boolean

    Private Correlation As Double()
    Private Eingang As String
    Private ReadOnly Terminator As String

    Private FirstValue As Double
    Private SecondValue As Double

    ''' <summary>
    ''' Y is a jagged array, so each inner array must be allocated on its own and may differ in
    ''' length. Indexing a row that was never allocated throws.
    ''' </summary>
    Private Y As Double()()
    Private UseY As Boolean()
    Private Outlier As Boolean()
    ''' <summary>
    ''' This ReadOnly array reference cannot be reassigned or ReDim'd outside the constructor. It
    ''' must therefore be sized there, and only its elements may change afterwards.
    ''' </summary>
    Private ReadOnly Sy0 As Double()

    Private ReadOnly SF0 As Double()
    Private ReadOnly SF1 As Double()
    Private ReadOnly verfSt As Double()
    Private ReadOnly verfVarKo As Double()

    ''' <summary>
    ''' These Double fields hold 0 until code assigns them.
    ''' </summary>
    Private Bestimmungsgrenze As Double
    Private Nachweisgrenze As Double
    Private Erfassungsgrenze As Double

    Private FFaktor As Double()()
    Private A As Double()
    Private B As Double()
    Private C As Double()
    Private D As Double()
    Private E As Double()
    Private F As Double()
    Private K As Double()
    Private Sx As Double()
    Private Sy As Double()
    Private Sxy As Double()
    Private V As Double()
    Private Xmax As Double
    Private Xmin As Double
    Private Ymax As Double
    Private Ymin As Double
    Private D1 As Double
    Private DifX As Double
    Private DifY As Double
    Private Breite As Double
    Private Höhe As Double
    Private FaktorX As Double
    Private FaktorY As Double
    Private bx As Double
    Private by As Double
    Private DeltaX As Double
    Private VB1 As Double
    Private VB2 As Double
    Private PhotometerNullValue As Integer
    Private IsIntern As Boolean
    Private Messpunkte As Int32
    Private Seite As Integer

    'Nach DIN Bestimmung:
    Private Const MinSatzlänge As Int32 = 40
    Private Const Grenze As Double = 0.03

    Private Const MarginX As Int32 = 10
    Private Const MarginY As Int32 = 10
    Private StrichabstandX As Int32
    Private StrichabstandY As Int32

    Private WahrePunkte As Int32 'Die Punkte, die zur Regression genutzt werden...
    Private RoundX As Int32

    ''' <summary>
    ''' Daten stays Nothing until a StringBuilder is created, so appending to it before then throws.
    ''' </summary>
    Private Daten As StringBuilder

    Private DeleteFromFileLoad As Boolean
    Private ext As String
    ''' <summary>
    ''' A Char field starts as Chr(0) until it is assigned.
    ''' </summary>
    Private Dezimalzeichen As Char


#End Region

#Region " Eigene Klassenmodule "
    Private Ersteller As Erstellt
#End Region

    Private IsDINMethod As Integer
End Class
