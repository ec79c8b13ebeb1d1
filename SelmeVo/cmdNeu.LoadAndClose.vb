' Sets up, configures and tears down a form that shows measurement results in two scaled plots.
' The constructor fills the fixed sample-count list. Load then fills and preselects the selection
' lists, prepares the pens and draws both empty scales. FormClosing stores the digit setting, and
' CleanUp releases the pens, fonts, bitmaps and tables and resets the fields. Load and WriteError
' both reach the parent through MyParent, so Set_My_Parent has to be assigned before the form is
' shown.
Option Explicit On
Imports SpreadsheetML
Imports System.Globalization
Imports PF3.Labormodule

Partial Friend Class cmdNeu
    Inherits System.Windows.Forms.Form
    Implements SelmeVo.IMN_Form

    Private WithEvents lblLOT As System.Windows.Forms.Label

    Private Sub frmLumi_FormClosing(sender As Object, e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Str puts a leading space before non-negative numbers and Trim removes it, so 3 is stored
        ' as "3". If CleanUp has already run, NumberOfDigits is 0 at this point, and "0" is
        ' stored.
        SaveSetting("Photometer", "Einstellungen", "NumberOfDigits", Trim(Str(NumberOfDigits)))
    End Sub
    ''' <summary>
    ''' Holds the frmDataexport whose menu items Load enables and whose WriteErrorM receives this
    ''' form's error reports.
    ''' </summary>
    Friend WriteOnly Property Set_My_Parent() As frmDataexport
        Set(ByVal Value As frmDataexport)
            MyParent = Value
        End Set
    End Property
    Friend WriteOnly Property Set_My_Parent_Form() As frmOnline
        Set(ByVal Value As frmOnline)
            MyParentForm = Value
        End Set
    End Property
    ''' <summary>
    ''' Releases the drawing objects and data tables, then resets every state field. The IsDisposed
    ''' check makes a call on an already disposed form return without touching anything.
    ''' </summary>
    Private Sub CleanUp() Implements IMN_ALL.CleanUp
        If Me.IsDisposed Then Exit Sub
        TTest = Nothing
        LumiRows = Nothing
        TTest = Nothing
        LumiRows = Nothing
        ' Disposal goes through the shared frmDataexport.DisposeObject helper, while the bitmaps
        ' and their graphics are disposed directly below.
        frmDataexport.DisposeObject(dtTox2)

        frmDataexport.DisposeObject(dtTox)
        frmDataexport.DisposeObject(testdt)
        frmDataexport.DisposeObject(dsTox)
        bmp_1.Dispose()
        bmp_1 = Nothing
        btgr_1.Dispose()
        btgr_1 = Nothing
        bmp_2.Dispose()
        bmp_2 = Nothing
        btgr_2.Dispose()
        btgr_2 = Nothing
        CI = Nothing

        frmDataexport.DisposeObject(BStift)
        frmDataexport.DisposeObject(GStift)
        frmDataexport.DisposeObject(SStift)
        frmDataexport.DisposeObject(RStift)
        frmDataexport.DisposeObject(CStift)
        frmDataexport.DisposeObject(dottedRStift)

        DoPrint = Nothing

        frmDataexport.DisposeObject(Font7)
        frmDataexport.DisposeObject(Font9)
        frmDataexport.DisposeObject(FontSymbol9Bold)
        frmDataexport.DisposeObject(FontSymbol10)
        frmDataexport.DisposeObject(Font10)
        frmDataexport.DisposeObject(Font10Bold)


        ' The null check lets CleanUp run even when the list was already dropped. The list is
        ' cleared before the reference is released.
        If ProbenListe IsNot Nothing Then
            ProbenListe.Clear()
            ProbenListe = Nothing
        End If
        ' Assigning Nothing to a value-type field gives its type default. So after this block
        ' AnzahlWerte, N2 and NumberOfDigits are 0 rather than -99, FaktorX_1 is 0 rather than 33,
        ' and the Boolean flags are False.
        AnzahlWerte = Nothing
        Seite = Nothing
        N2 = Nothing
        NULLStandards = Nothing
        NumberOfDigits = Nothing
        UsedColumns = Nothing
        EC_50 = Nothing
        EC_20 = Nothing
        EC_50_Pro = Nothing
        EC_20_Pro = Nothing
        conf_50_min = Nothing
        conf_50_max = Nothing
        conf_20_min = Nothing
        conf_20_max = Nothing
        conf_50_min_Pro = Nothing
        conf_50_max_Pro = Nothing
        conf_20_min_Pro = Nothing
        conf_20_max_Pro = Nothing
        Rquadrat = Nothing
        Slope = Nothing
        conf_factor_50 = Nothing
        conf_factor_20 = Nothing
        conf_factor_50_Pro = Nothing
        conf_factor_20_Pro = Nothing
        VariationCoefficient = Nothing
        MethodVariation = Nothing
        A_Konz = Nothing
        B_Konz = Nothing
        InitialValue = Nothing
        Gamma = Nothing
        Xmin_1 = Nothing
        Ymin_1 = Nothing
        Xmax_1 = Nothing
        Ymax_1 = Nothing
        Breite_1 = Nothing
        Höhe_1 = Nothing
        FaktorX_1 = Nothing
        FaktorY_1 = Nothing
        Xmin_2 = Nothing
        Ymin_2 = Nothing
        Xmax_2 = Nothing
        Ymax_2 = Nothing
        Breite_2 = Nothing
        Höhe_2 = Nothing
        FaktorX_2 = Nothing
        FaktorY_2 = Nothing
        K_Faktor_5 = Nothing
        K_Faktor_15 = Nothing
        K_Faktor_30 = Nothing
        IsRLU = Nothing
        IstATP = Nothing
        ' The strings are first emptied and then set to Nothing, so they end as Nothing, not as
        ' String.Empty.
        Empfangen = String.Empty
        FileName = String.Empty
        Empfangen = Nothing
        FileName = Nothing
        MyParent = Nothing
    End Sub

    ''' <summary>
    ''' Builds one report from the Form resource text, the runtime type name, the Komma resource,
    ''' the caller label and the full exception text, then hands it to the parent. The empty Catch
    ''' means a failed report never throws back into the caller, for example when MyParent is
    ''' Nothing.
    ''' </summary>
    Private Sub WriteError(ByVal Caller As String, ByRef e As Exception) Implements IMN_ALL.WriteError
#Disable Warning CA1031 ' Do not catch general exception types
        Try
            Dim T As String = My.Resources.Form & Me.GetType().Name & My.Resources.Komma & Caller & vbNewLine & e.ToString
            MyParent.WriteErrorM(T, e)
        Catch ex As Exception
        End Try
#Enable Warning CA1031 ' Do not catch general exception types
    End Sub
    ''' <summary>
    ''' Several counters start at -99, which lies outside the 4 to 50 range that Load offers in
    ''' lstAnzahl.
    ''' </summary>
    Friend AnzahlWerte As Integer = -99
    Friend Seite As Integer = 0
    Friend N2 As Integer = -99
    Friend NULLStandards As Integer = 0
    Friend NumberOfDigits As Integer = -99
    Private UsedColumns As Integer = 0
    Private EC_50 As Double = 0.0
    Private EC_20 As Double = 0.0
    Private EC_50_Pro As Double = 0.0
    Private EC_20_Pro As Double = 0.0
    Private conf_50_min As Double = 0.0
    Private conf_50_max As Double = 0.0
    Private conf_20_min As Double = 0.0
    Private conf_20_max As Double = 0.0
    Private conf_50_min_Pro As Double = 0.0
    Private conf_50_max_Pro As Double = 0.0
    Private conf_20_min_Pro As Double = 0.0
    Private conf_20_max_Pro As Double = 0.0
    Private Rquadrat As Double = 0.0
    Private Slope As Double = 0.0
    Private conf_factor_50 As Double = 0.0
    Private conf_factor_20 As Double = 0.0
    Private conf_factor_50_Pro As Double = 0.0
    Private conf_factor_20_Pro As Double = 0.0
    Private VariationCoefficient As Double = 0.0
    Private MethodVariation As Double = 0.0
    Private A_Konz As Double = 0.0
    Private B_Konz As Double = 0.0
    Private InitialValue As Double = 0.0
    Private Gamma As Double = 0.0
    ''' <summary>
    ''' Declared with upper bound 35, so it holds 36 elements, indexed 0 to 35.
    ''' </summary>
    Private TTest(35) As Double
    Private Xmin_1 As Double = 0.0
    Private Ymin_1 As Double = 0.0
    Private Xmax_1 As Double = 0.0
    Private Ymax_1 As Double = 0.0
    Private Breite_1 As Double = 0.0
    Private Höhe_1 As Double = 0.0
    ''' <summary>
    ''' The X and Y factors of both plots start at 33 and 25, while the remaining bounds and sizes
    ''' start at 0.
    ''' </summary>
    Private FaktorX_1 As Double = 33
    Private FaktorY_1 As Double = 25
    Private Xmin_2 As Double = 0.0
    Private Ymin_2 As Double = 0.0
    Private Xmax_2 As Double = 0.0
    Private Ymax_2 As Double = 0.0
    Private Breite_2 As Double = 0.0
    Private Höhe_2 As Double = 0.0
    Private FaktorX_2 As Double = 33
    Private FaktorY_2 As Double = 25
    Private K_Faktor_5 As Double = 0.0
    Private K_Faktor_15 As Double = 0.0
    Private K_Faktor_30 As Double = 0.0
    Private IsRLU As Boolean = False
    Private IstATP As Boolean = False
    Private Empfangen As String = String.Empty
    Private FileName As String = String.Empty
    ''' <summary>
    ''' Numbers for the list entries are formatted with the invariant culture, so they don't depend
    ''' on the user's regional settings.
    ''' </summary>
    Private CI As CultureInfo = CultureInfo.InvariantCulture
    Private BStift As New System.Drawing.Pen(Color.Blue, 1.0!)
    Private GStift As New System.Drawing.Pen(Color.Green, 1.0!)
    Private SStift As New System.Drawing.Pen(Color.Black, 2.0!)
    Private RStift As New System.Drawing.Pen(Color.Red, 1.0!)
    Private CStift As New System.Drawing.Pen(Color.Cyan, 1.0!)
    ''' <summary>
    ''' Starts as a plain solid red pen. Load gives it its dash pattern before the first scale is
    ''' drawn.
    ''' </summary>
    Private dottedRStift As New System.Drawing.Pen(Color.Red, 1.0!)
    ''' <summary>
    ''' The font family names come from the resources, and all six fonts are disposed in CleanUp.
    ''' </summary>
    Private Font7 As New System.Drawing.Font(My.Resources.Arial, 7.0!, System.Drawing.FontStyle.Regular)
    Private Font9 As New System.Drawing.Font(My.Resources.Arial, 9.0!, System.Drawing.FontStyle.Regular)
    Private FontSymbol9Bold As New System.Drawing.Font(My.Resources.Symbol, 9.0!, System.Drawing.FontStyle.Bold)
    Private FontSymbol10 As New System.Drawing.Font(My.Resources.Symbol, 10.0!, System.Drawing.FontStyle.Regular)
    Private Font10 As New System.Drawing.Font(My.Resources.Arial, 10.0!, System.Drawing.FontStyle.Regular)
    Private Font10Bold As New System.Drawing.Font(My.Resources.Arial, 10.0!, System.Drawing.FontStyle.Bold)
    Private Pinsel As New System.Drawing.SolidBrush(Color.Black)
    Private Ersteller As New Erstellt
    Private OldListIndex As Integer = -99
    Private OldInitial As Double = 0
    Private LRUCounter As Integer = 0
    Private DoPrint As Boolean = False

    ''' <summary>
    ''' The list holds the 31 numbers from 4 to 50 that are divisible by 2 or 3, so 5, 7, 25, 35 and
    ''' 49 are left out.
    ''' </summary>
    Friend Sub New()
        MyBase.New()

        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        ProbenListe = New List(Of Integer)(New Integer() {4, 6, 8, 9, 10, 12, 14, 15, 16, 18, 20, 21, 22, 24, 26, 27, 28, 30, 32, 33,
                                                         34, 36, 38, 39, 40, 42, 44, 45, 46, 48, 50})
    End Sub
    ''' <summary>
    ''' Texts are set first, then the controls are hidden or disabled and the lists are filled.
    ''' InitializeValues and SetErsteller run only after every list has a selection. Any exception,
    ''' including one from a MyParent that was never set, goes to WriteError.
    ''' </summary>
    Private Sub frmLumi_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
#Disable Warning CA1031 ' Do not catch general exception types
        Try
            _SetText()
            lstUnit.Visible = False
            lblInitial.Visible = False
            txtInitial.Visible = False
            cmdAbbrechen.Visible = False
            cmdPrint.Enabled = False
            Me.Progress1.Visible = False
            MyParent.mnCopyGraphic.Enabled = True
            MyParent.mnSaveGraphic.Enabled = True
            MyParent.mnCopyWindow.Enabled = True
            MyParent.mnSaveWindow.Enabled = True
            ' Adds the 47 entries "4" to "50". Index 6 then selects "10", because 4 + 6 = 10.
            For i As Integer = 4 To 50
                lstAnzahl.Items.Add(i.ToString(CI))
            Next
            lstAnzahl.SelectedIndex = 6
            lstUnit.Items.Add("mg/l")
            lstUnit.Items.Add("mmol/l")
            lstUnit.Items.Add("mol/l")
            lstUnit.Items.Add("µg/l")
            lstUnit.Items.Add("ppm")
            lstUnit.Items.Add("ppb")
            ' Index 0 preselects "mg/l", although lstUnit stays hidden at this point.
            lstUnit.SelectedIndex = 0
            lstVerfahren.Items.Add("BioTox (x = dilution acc. EN, y = inhibition %)")
            lstVerfahren.Items.Add("ATP-Test (x = dilution acc. EN, y = RLU)")
            lstVerfahren.Items.Add("BioTox (x = concentration, y = inhibition %)")
            lstVerfahren.Items.Add("ATP-Test (x = concentration, y = RLU)")
            ' Index 0 preselects the BioTox method with dilution on x and inhibition % on y.
            lstVerfahren.SelectedIndex = 0
            InitializeValues()

            SetErsteller()

            chkMin30.Checked = True

            rbtGamma.Checked = True
            ' Each dash is 4 pen widths long, followed by a gap of 2. It is set before
            ' Draw_Scale_1 and Draw_Scale_2 so that anything drawn from here on with this pen
            ' comes out dotted.
            dottedRStift.DashPattern = New Single() {4.0F, 2.0F}
            Draw_Scale_1()
            Draw_Scale_2()
            ' Save starts disabled, like Print above, so neither can run before there are results.
            cmdSave.Enabled = False
        Catch ex As Exception
            ' The caller label names this method in the report that is passed on to the parent.
            WriteError("Sub frmLumi_Load", ex)
        End Try
#Enable Warning CA1031 ' Do not catch general exception types
    End Sub

End Class
