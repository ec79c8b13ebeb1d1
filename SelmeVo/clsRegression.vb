' Fits a polynomial of degree 1 to 4 to (x, y) rows by least squares, optionally through the
' origin. It then derives residual deviations, a correlation value per degree, the Verfahrens
' values and, for straight lines only, Nachweisgrenze, Erfassungsgrenze, Bestimmungsgrenze and a
' critical y value. A run in Berechnen starts when both Values (or Values2) and Regression have
' been assigned, whichever comes second, so Set_My_Parent, Force_Zero, Significance, Fixed_Grad
' and Used_Values belong before that. Berechnen sums powers into Get_Summs and centred sums into
' Get_Sigmas, solves the normal equations by determinant ratios into Get_Factors, marks
' Get_Outliers, and lets Calc_Variance fill Abweichungen and Korrelation. A complete run clears
' RegressionIsSet and UsedIsSet, so the next run needs Regression assigned again and uses all rows
' unless a new mask is given; Status reports the outcome and errors go to MyParent.
Option Strict Off
Option Explicit On
Imports System.Math
Imports System.Globalization
Friend Class clsRegression
    Implements IMN_Class, IDisposable


    'Darstellung der Funktion
    'y(x)=Ax+Bx+Cx+Dx+Ex

    'y(x)=Ax
    'Linear

    'y(x)=Ax+Bx
    'Quadratisch

    'y(x)=Ax+Bx+Cx
    'Kubisch

    'y(x)=Ax+Bx+Cx+Dx
    'Vierter Grad

#Region "definitions"
    'local variables

    Private MyParent As frmDataexport = Nothing
    ''' <summary>
    ''' Culture used when numbers are formatted into error and log texts, both in the messages shown
    ''' through MyParent and in the texts passed to WriteError.
    ''' </summary>
    Private CI As CultureInfo = System.Globalization.CultureInfo.CurrentCulture
    ''' <summary>
    ''' ArrayIsSet and RegressionIsSet gate Berechnen: each setter starts a run only when the other
    ''' flag is already true. A complete run clears RegressionIsSet, while ArrayIsSet stays true
    ''' until CleanUp, so assigning Regression again recomputes on the stored rows.
    ''' </summary>
    Private ArrayIsSet As Boolean = False
    Private RegressionIsSet As Boolean = False
    ''' <summary>
    ''' When true the fits pass through the origin: A is held at 0, reduced systems without the
    ''' constant column are solved, and ZTeiler is raised by one.
    ''' </summary>
    Private NullErzwingen As Boolean = False
    ''' <summary>
    ''' Degree after clamping in Regression, 1 to 4; it selects the fit routine, how many power sums
    ''' Berechnen accumulates, the divisors in Calc_Variance and the Korrelation slot that is
    ''' written.
    ''' </summary>
    Private Grad As Integer = 0
    ''' <summary>
    ''' Loop counter kept at class level and reused by the loops in Berechnen and Calc_Variance; its
    ''' value between calls carries no meaning.
    ''' </summary>
    Private Zähler As Integer = 0
    ''' <summary>
    ''' One value 1 − Sxy2/Sy2 per degree at index Grad − 1. ClearVariables does not reset this
    ''' array, so the slots of degrees not fitted in the current run keep values from earlier runs.
    ''' </summary>
    Private Korrelation(3) As Double
    ''' <summary>
    ''' Data rows with x at index 0 and y at index 1. Berechnen requires at least two rows, more
    ''' rows than the degree, and a first row with exactly two entries.
    ''' </summary>
    Private Werte()() As Double = Nothing
    ''' <summary>
    ''' Per-row flag; only rows flagged True enter the sums, the residuals and the outlier tests. It
    ''' must have at least as many entries as Werte has rows, since it is indexed by row number.
    ''' </summary>
    Private UsedY() As Boolean = Nothing
    ''' <summary>
    ''' Threshold table for the outlier tests, rebuilt by InitAusreißer each time a test runs; a
    ''' test reads row n − 4 for upper bound n and a column chosen by Significance.
    ''' </summary>
    Private Ausr()() As Double = Nothing
    ''' <summary>
    ''' Determinante0 is the determinant of the normal-equation matrix; each later one is the same
    ''' matrix with one column replaced by the right-hand sums, and each coefficient is the ratio to
    ''' Determinante0. They are fields so the error messages can print them.
    ''' </summary>
    Private Determinante0 As Double = 0.0R
    Private Determinante1 As Double = 0.0R
    Private Determinante2 As Double = 0.0R
    Private Determinante3 As Double = 0.0R
    Private Determinante4 As Double = 0.0R
    Private Determinante5 As Double = 0.0R
    ''' <summary>
    ''' Slope of the fitted curve at Xquer (B for a line), used as divisor for the Verfahrens
    ''' values. ClearVariables does not reset it; each degree branch in Calc_Variance assigns it
    ''' only when its point count suffices.
    ''' </summary>
    Private EM As Double = 0.0R
    ''' <summary>
    ''' True once Used_Values assigned a mask; while false, Berechnen builds an all-True mask with
    ''' FillUsed. Cleared after each complete run.
    ''' </summary>
    Private UsedIsSet As Boolean = False
    Private Meldung As String = String.Empty
    ''' <summary>
    ''' Divisor for means, centred sums and degrees of freedom: the number of used rows, plus one
    ''' when NullErzwingen is set. Example: 8 used rows with forced zero give 9.
    ''' </summary>
    Private ZTeiler As Integer = 0
    ''' <summary>
    ''' Decides which fit may report a failure with the system sound and MyParent.My_Error: 0 for
    ''' linear, 1 quadratic, 2 cubic, 3 fourth degree. Other fits fail with Status only.
    ''' </summary>
    Private FixedGrad As Integer = 0
    ''' <summary>
    ''' 26 rows of 7 columns filled once by Set_t_values; Get_T_Value reads row F − 5 and a column
    ''' chosen from Significance and the side count.
    ''' </summary>
    Private t_values()() As Double
    ''' <summary>
    ''' When true, the fit routines skip the sound and message on a zero variance or determinant; in
    ''' this class it is only ever assigned False, in CleanUp.
    ''' </summary>
    Private SuppressInfo As Boolean = False
    ''' <summary>
    ''' Deviation results written by Calc_Variance and read through the read-only properties below;
    ''' unlike the other result holders it is not exposed directly.
    ''' </summary>
    Private Abweichungen As clsDataAbweichungen = Nothing

    'Properties
    ' Properties

#Region "Properties"
    ' Write-Only Properties
    Friend WriteOnly Property Set_My_Parent() As frmDataexport
        Set(value As frmDataexport)
            MyParent = value
        End Set
    End Property
    ''' <summary>
    ''' Only affects whether a failed fit is reported through MyParent; see the FixedGrad field for
    ''' the value tied to each degree.
    ''' </summary>
    Friend WriteOnly Property Fixed_Grad As Integer
        Set(value As Integer)
            FixedGrad = value
        End Set
    End Property
#End Region

    ' Read/Write Properties

    Friend Property Get_Borders As clsDataGrenzen = Nothing
    ''' <summary>
    ''' These result holders are created in New and reused across runs; ClearVariables zeroes their
    ''' fields at the start of each Berechnen, so callers read them only after the run ends.
    ''' </summary>
    Friend Property Get_Sigmas As clsDataSigmas
    Friend Property Get_Summs As clsDataSummen
    Friend Property Get_Factors As clsDataRegFaktoren
    ''' <summary>
    ''' Per-row outlier flags, sized to UsedY by ClearAusreißer; a row is True only when a fit's
    ''' outlier test ran and that row's scaled residual exceeded the table threshold.
    ''' </summary>
    Friend Property Get_Outliers As Boolean() = Nothing

    ' Read-Only Properties
    '---------------------------------------------------------------------------------------
    ' Procedure : Rest_Standard_Abweichung
    ' DateTime  : 25.01.2005 11:21
    ' Unit      : clsRegression
    ' Purpose   : Restabweichung
    '---------------------------------------------------------------------------------------
    '
    Friend ReadOnly Property Rest_Standard_Abweichung() As Double
        Get
            ' Residual standard deviation Sy1, whose divisor is ZTeiler minus the number of fitted
            ' coefficients: 2 for linear, 3, 4 and 5 for the higher degrees.
            Rest_Standard_Abweichung = Abweichungen.Sy1
        End Get
    End Property
    '---------------------------------------------------------------------------------------
    ' Procedure : Verfahrens_Variations_Koeffizient
    ' DateTime  : 25.01.2005 11:26
    ' Unit      : clsRegression
    ' Purpose   : Verfahrensvariationskoeffizient
    '---------------------------------------------------------------------------------------
    '
    Friend ReadOnly Property Verfahrens_Variations_Koeffizient() As Double
        Get
            ' VerfStAbw × 100 / Xquer, or 1 when EM or Xquer was zero in Calc_Variance.
            Verfahrens_Variations_Koeffizient = Abweichungen.VerfVarKoeff
        End Get
    End Property
    '---------------------------------------------------------------------------------------
    ' Procedure : Verfahrens_Standard_Abweichung
    ' DateTime  : 25.01.2005 11:27
    ' Unit      : clsRegression
    ' Purpose   : Verfahrensstandardabweichung
    '---------------------------------------------------------------------------------------
    '
    Friend ReadOnly Property Verfahrens_Standard_Abweichung() As Double
        Get
            ' |Sy1 / EM|, or 1 when EM or Xquer was zero in Calc_Variance.
            Verfahrens_Standard_Abweichung = Abweichungen.VerfStAbw
        End Get
    End Property
    '---------------------------------------------------------------------------------------
    ' Procedure : Standard_Abweichung_X0
    ' DateTime  : 25.01.2005 11:29
    ' Unit      : clsRegression
    ' Purpose   : Standardabweichung X0
    '---------------------------------------------------------------------------------------
    '
    Friend ReadOnly Property Standard_Abweichung_X0() As Double
        Get
            ' Intercept and slope deviations are computed only for straight lines, so every other
            ' degree reports 0.
            If Grad <> RegressionTyp.Linear Then
                Standard_Abweichung_X0 = 0.0R
            ElseIf NullErzwingen Then
                Standard_Abweichung_X0 = Abweichungen.SF0b
            Else
                ' SF0a = Sy1 × √(1/ZTeiler + Xquer²/QX2), computed in Calc_Variance for the
                ' free-intercept line.
                Standard_Abweichung_X0 = Abweichungen.SF0a
            End If
        End Get
    End Property
    '---------------------------------------------------------------------------------------
    ' Procedure : Standard_Abweichung_X1
    ' DateTime  : 25.01.2005 11:30
    ' Unit      : clsRegression
    ' Purpose   : Standardabweichung X1
    '---------------------------------------------------------------------------------------
    '
    Friend ReadOnly Property Standard_Abweichung_X1() As Double
        Get
            If Grad <> RegressionTyp.Linear Then
                Standard_Abweichung_X1 = 0.0R
            ElseIf NullErzwingen Then
                Standard_Abweichung_X1 = Abweichungen.SF1b
            Else
                ' SF1a = Sy1 / √QX2, the slope deviation of the free-intercept line.
                Standard_Abweichung_X1 = Abweichungen.SF1a
            End If
        End Get
    End Property
    ''' <summary>
    ''' Run state text: "BUSY" while summing, "OK" after success, "Err" or "ERR" on failure. Many
    ''' helpers write it as a side effect, including every determinant function, so it reflects the
    ''' last step that assigned it.
    ''' </summary>
    Friend Property Status As String = String.Empty
    Friend ReadOnly Property Correlation_Coefficient() As Double()
        Get
            ' Returns the field array itself, not a copy, so the caller sees later runs' values
            ' and any change the caller makes lands in the stored array.
            Correlation_Coefficient = Korrelation
        End Get
    End Property

    ' Write-Only Properties
    Friend WriteOnly Property Force_Zero() As Boolean
        Set(value As Boolean)
            ' Must be set before the run is triggered; it changes ZTeiler, which systems are
            ' solved and which deviation properties return non-zero values.
            NullErzwingen = value
        End Set
    End Property

    ' Read/Write Properties
    Friend WriteOnly Property Regression() As Integer
        Set(value As Integer)
            ' Values below Linear (1) or above 4 fall back to 1, so for example 0 or 7 fit a
            ' straight line.
            Grad = value
            If value < RegressionTyp.Linear Then
                Grad = 1
            End If
            If value > 4 Then
                Grad = 1
            End If
            ' Marks the degree as set and computes right away when rows are already present;
            ' otherwise the later Values or Values2 assignment triggers the run.
            RegressionIsSet = True
            If ArrayIsSet Then
                Berechnen()
            End If
        End Set
    End Property
    Friend WriteOnly Property Values() As Double()()
        Set(value As Double()())
            ' The pre-sized rows are replaced by the assignment below, so Werte ends up referring
            ' to the caller's array and later changes to that array show in the next run.
            ReDim Werte(value.GetUpperBound(0))
            For i As Integer = 0 To UBound(value, 1) : ReDim Werte(i)(1) : Next
            Werte.Initialize()
            Werte = value
            ArrayIsSet = True
            If RegressionIsSet Then
                Berechnen()
            End If
        End Set
    End Property
    ''' <summary>
    ''' Copies single-precision data into fresh two-entry Double rows, so the stored rows are
    ''' independent of the caller's array.
    ''' </summary>
    Friend WriteOnly Property Values2() As Single()()
        Set(value As Single()())
            ReDim Werte(value.GetUpperBound(0))
            For k As Integer = 0 To UBound(value, 1) : ReDim Werte(k)(1) : Next
            Werte.Initialize()
            ' Each source row must have at most two entries, the size of the target rows; the row
            ' count of value sets the row count of Werte.
            For i As Integer = 0 To value.GetUpperBound(0)
                For j As Integer = 0 To value(i).GetUpperBound(0)
                    Werte(i)(j) = value(i)(j)
                Next
            Next
            ArrayIsSet = True
            If RegressionIsSet Then
                Berechnen()
            End If
        End Set
    End Property
    ' Write-Only Properties
    Friend WriteOnly Property Used_Values() As Boolean()
        Set(value As Boolean())
            ' Keeps the caller's array; it applies to the next run only, because a complete run
            ' clears UsedIsSet and the run after that falls back to all rows.
            UsedY = value
            UsedIsSet = True
        End Set
    End Property

    ' Read/Write Properties
    Friend Property Significance As Double = 0.05R
#End Region

#Region "Methods"
    ' IDisposable
    Friend Property Is_Disposed As Boolean = False
    Friend Sub Dispose() Implements IDisposable.Dispose
        ' Don't Change this procedure !
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
    ''' <summary>
    ''' CleanUp already sets Is_Disposed, so a second Dispose finds it set and does nothing.
    ''' </summary>
    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not Is_Disposed Then
            If disposing Then
                CleanUp()
                Is_Disposed = True
            End If
        End If
    End Sub
    ''' <summary>
    ''' Runs once, guarded by Is_Disposed; it drops the arrays and the T table, resets flags and
    ''' counters and hands the five data holders to frmDataexport.DisposeObject. The object is not
    ''' meant for new runs afterwards.
    ''' </summary>
    Private Sub CleanUp() Implements IMN_ALL.CleanUp
        If Is_Disposed Then Return
        Is_Disposed = True
        'local arrays
        Korrelation = Nothing
        Werte = Nothing
        UsedY = Nothing
        Get_Outliers = Nothing
        Ausr = Nothing
        t_values = Nothing
        Korrelation = Nothing
        Werte = Nothing
        UsedY = Nothing
        Get_Outliers = Nothing
        Ausr = Nothing
        'lokale varablen
        SuppressInfo = False
        t_values = Nothing
        CI = Nothing
        ArrayIsSet = False
        RegressionIsSet = False
        NullErzwingen = False
        Grad = Nothing
        Zähler = Nothing
        Determinante0 = Nothing
        Determinante1 = Nothing
        Determinante2 = Nothing
        Determinante3 = Nothing
        Determinante4 = Nothing
        Determinante5 = Nothing
        frmDataexport.DisposeObject(Get_Summs)
        frmDataexport.DisposeObject(Abweichungen)
        frmDataexport.DisposeObject(Get_Sigmas)
        frmDataexport.DisposeObject(Get_Borders)
        frmDataexport.DisposeObject(Get_Factors)
        EM = 0.0R
        Significance = 0.0R
        UsedIsSet = False
        Status = String.Empty
        Meldung = String.Empty
        Status = Nothing
        Meldung = Nothing
        ZTeiler = Nothing
        FixedGrad = Nothing
        MyParent = Nothing
    End Sub
    ''' <summary>
    ''' Builds a text from resource strings, the caller name and the exception text and passes it to
    ''' MyParent.WriteErrorM; any exception raised while doing so, for instance when MyParent is not
    ''' set, is swallowed so error reporting itself cannot throw.
    ''' </summary>
    Private Sub WriteError(Caller As String, ByRef e As Exception) Implements IMN_ALL.WriteError
        Try
            Dim ErrorString As String = My.Resources.Klasse & Me.GetType.Name & My.Resources.Komma & Caller
            If e IsNot Nothing Then
                ErrorString &= vbNewLine & e.ToString
            End If
            MyParent.WriteErrorM(ErrorString, e)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' The five holders are created first because ClearVariables writes into their fields; the T
    ''' table is then loaded once for the object's life.
    ''' </summary>
    Friend Sub New()
        Get_Summs = New clsDataSummen
        Abweichungen = New clsDataAbweichungen
        Get_Sigmas = New clsDataSigmas
        Get_Borders = New clsDataGrenzen
        Get_Factors = New clsDataRegFaktoren
        ClearVariables()
        UsedIsSet = False
        Korrelation.Initialize()
        Set_t_values()
    End Sub
    Private Sub Set_t_values()
        Try
            ' Jagged table of 26 rows, each later sized to 7 columns; Get_T_Value reads row F − 5
            ' for F from 6 to 30.
            ReDim t_values(25)
            t_values.Initialize()
            ReDim t_values(0)(6) : t_values(0)(0) = 1.476 : t_values(0)(1) = 2.015 : t_values(0)(2) = 2.571 : t_values(0)(3) = 3.365 : t_values(0)(4) = 4.032 : t_values(0)(5) = 5.893 : t_values(0)(6) = 6.869
            ReDim t_values(1)(6) : t_values(1)(0) = 1.44 : t_values(1)(1) = 1.943 : t_values(1)(2) = 2.447 : t_values(1)(3) = 3.143 : t_values(1)(4) = 3.707 : t_values(1)(5) = 5.208 : t_values(1)(6) = 5.959
            ReDim t_values(2)(6) : t_values(2)(0) = 1.415 : t_values(2)(1) = 1.895 : t_values(2)(2) = 2.365 : t_values(2)(3) = 2.998 : t_values(2)(4) = 3.499 : t_values(2)(5) = 4.785 : t_values(2)(6) = 5.408
            ReDim t_values(3)(6) : t_values(3)(0) = 1.397 : t_values(3)(1) = 1.86 : t_values(3)(2) = 2.306 : t_values(3)(3) = 2.896 : t_values(3)(4) = 3.355 : t_values(3)(5) = 4.501 : t_values(3)(6) = 5.041
            ReDim t_values(4)(6) : t_values(4)(0) = 1.383 : t_values(4)(1) = 1.833 : t_values(4)(2) = 2.262 : t_values(4)(3) = 2.821 : t_values(4)(4) = 3.25 : t_values(4)(5) = 4.297 : t_values(4)(6) = 4.781
            ReDim t_values(5)(6) : t_values(5)(0) = 1.372 : t_values(5)(1) = 1.812 : t_values(5)(2) = 2.228 : t_values(5)(3) = 2.764 : t_values(5)(4) = 3.169 : t_values(5)(5) = 4.144 : t_values(5)(6) = 4.587
            ReDim t_values(6)(6) : t_values(6)(0) = 1.363 : t_values(6)(1) = 1.796 : t_values(6)(2) = 2.201 : t_values(6)(3) = 2.718 : t_values(6)(4) = 3.106 : t_values(6)(5) = 4.025 : t_values(6)(6) = 4.437
            ReDim t_values(7)(6) : t_values(7)(0) = 1.356 : t_values(7)(1) = 1.782 : t_values(7)(2) = 2.179 : t_values(7)(3) = 2.681 : t_values(7)(4) = 3.055 : t_values(7)(5) = 3.93 : t_values(7)(6) = 4.318
            ReDim t_values(8)(6) : t_values(8)(0) = 1.35 : t_values(8)(1) = 1.771 : t_values(8)(2) = 2.16 : t_values(8)(3) = 2.65 : t_values(8)(4) = 3.012 : t_values(8)(5) = 3.852 : t_values(8)(6) = 4.221
            ReDim t_values(9)(6) : t_values(9)(0) = 1.345 : t_values(9)(1) = 1.761 : t_values(9)(2) = 2.145 : t_values(9)(3) = 2.624 : t_values(9)(4) = 2.977 : t_values(9)(5) = 3.787 : t_values(9)(6) = 4.14
            ReDim t_values(10)(6) : t_values(10)(0) = 1.341 : t_values(10)(1) = 1.753 : t_values(10)(2) = 2.131 : t_values(10)(3) = 2.602 : t_values(10)(4) = 2.947 : t_values(10)(5) = 3.733 : t_values(10)(6) = 4.073
            ReDim t_values(11)(6) : t_values(11)(0) = 1.337 : t_values(11)(1) = 1.746 : t_values(11)(2) = 2.12 : t_values(11)(3) = 2.583 : t_values(11)(4) = 2.921 : t_values(11)(5) = 3.686 : t_values(11)(6) = 4.015
            ReDim t_values(12)(6) : t_values(12)(0) = 1.333 : t_values(12)(1) = 1.74 : t_values(12)(2) = 2.11 : t_values(12)(3) = 2.567 : t_values(12)(4) = 2.898 : t_values(12)(5) = 3.646 : t_values(12)(6) = 3.965
            ReDim t_values(13)(6) : t_values(13)(0) = 1.33 : t_values(13)(1) = 1.734 : t_values(13)(2) = 2.101 : t_values(13)(3) = 2.552 : t_values(13)(4) = 2.878 : t_values(13)(5) = 3.61 : t_values(13)(6) = 3.932
            ReDim t_values(14)(6) : t_values(14)(0) = 1.328 : t_values(14)(1) = 1.729 : t_values(14)(2) = 2.093 : t_values(14)(3) = 2.539 : t_values(14)(4) = 2.861 : t_values(14)(5) = 3.579 : t_values(14)(6) = 3.883
            ReDim t_values(15)(6) : t_values(15)(0) = 1.325 : t_values(15)(1) = 1.725 : t_values(15)(2) = 2.086 : t_values(15)(3) = 2.528 : t_values(15)(4) = 2.845 : t_values(15)(5) = 3.552 : t_values(15)(6) = 3.85
            ReDim t_values(16)(6) : t_values(16)(0) = 1.323 : t_values(16)(1) = 1.721 : t_values(16)(2) = 2.08 : t_values(16)(3) = 2.518 : t_values(16)(4) = 2.831 : t_values(16)(5) = 3.527 : t_values(16)(6) = 3.819
            ReDim t_values(17)(6) : t_values(17)(0) = 1.321 : t_values(17)(1) = 1.717 : t_values(17)(2) = 2.074 : t_values(17)(3) = 2.508 : t_values(17)(4) = 2.819 : t_values(17)(5) = 3.505 : t_values(17)(6) = 3.792
            ReDim t_values(18)(6) : t_values(18)(0) = 1.319 : t_values(18)(1) = 1.714 : t_values(18)(2) = 2.069 : t_values(18)(3) = 2.5 : t_values(18)(4) = 2.807 : t_values(18)(5) = 3.485 : t_values(18)(6) = 3.768
            ReDim t_values(19)(6) : t_values(19)(0) = 1.318 : t_values(19)(1) = 1.711 : t_values(19)(2) = 2.064 : t_values(19)(3) = 2.492 : t_values(19)(4) = 2.797 : t_values(19)(5) = 3.467 : t_values(19)(6) = 3.745
            ReDim t_values(20)(6) : t_values(20)(0) = 1.316 : t_values(20)(1) = 1.708 : t_values(20)(2) = 2.06 : t_values(20)(3) = 2.485 : t_values(20)(4) = 2.787 : t_values(20)(5) = 3.45 : t_values(20)(6) = 3.725
            ReDim t_values(21)(6) : t_values(21)(0) = 1.315 : t_values(21)(1) = 1.706 : t_values(21)(2) = 2.056 : t_values(21)(3) = 2.479 : t_values(21)(4) = 2.779 : t_values(21)(5) = 3.435 : t_values(21)(6) = 3.707
            ReDim t_values(22)(6) : t_values(22)(0) = 1.314 : t_values(22)(1) = 1.703 : t_values(22)(2) = 2.052 : t_values(22)(3) = 2.473 : t_values(22)(4) = 2.771 : t_values(22)(5) = 3.421 : t_values(22)(6) = 3.69
            ReDim t_values(23)(6) : t_values(23)(0) = 1.313 : t_values(23)(1) = 1.701 : t_values(23)(2) = 2.048 : t_values(23)(3) = 2.467 : t_values(23)(4) = 2.763 : t_values(23)(5) = 3.408 : t_values(23)(6) = 3.674
            ReDim t_values(24)(6) : t_values(24)(0) = 1.311 : t_values(24)(1) = 1.699 : t_values(24)(2) = 2.045 : t_values(24)(3) = 2.462 : t_values(24)(4) = 2.756 : t_values(24)(5) = 3.396 : t_values(24)(6) = 3.659
            ReDim t_values(25)(6) : t_values(25)(0) = 1.31 : t_values(25)(1) = 1.697 : t_values(25)(2) = 2.042 : t_values(25)(3) = 2.457 : t_values(25)(4) = 2.75 : t_values(25)(5) = 3.385 : t_values(25)(6) = 3.646
        Catch ex As Exception
            WriteError("Sub Set_t_values", ex)
        End Try
    End Sub
    Private Sub Berechnen()
        Try
            ' Without a caller-supplied mask every row counts as used.
            If Not UsedIsSet Then FillUsed()
            ' Set to OK first and replaced by Err at the first failed precondition below, which
            ' also ends the run.
            Status = "OK"
            ' Machbarkeit überprüfen
            If Not ArrayIsSet Then
                Status = "Err"
                Exit Sub
            End If
            ' A single row (upper bound 0) cannot be fitted.
            If UBound(Werte, 1) = 0 Then
                Status = "Err"
                Exit Sub
            End If
            ' Needs more rows than the degree: a cubic fit (Grad 3) with 3 rows stops here, with 4
            ' rows it passes. The check counts all rows, not only the used ones.
            If UBound(Werte, 1) + 1 <= Grad Then
                Status = "Err"
                Exit Sub
            End If
            If Werte Is Nothing Then
                Status = "Err"
                Exit Sub
            End If
            If Werte.Length < 2 Then
                Status = "Err"
                Exit Sub
            End If
            ' Only the first row's width is checked; every row is later read at indexes 0 and 1.
            If Werte(0).GetUpperBound(0) <> 1 Then
                Status = "Err"
                Exit Sub
            End If
            ' Ausgangswerte erstellen
            Status = "BUSY"
            ' Zeroes all sums and result fields so nothing from a previous run leaks into this
            ' one.
            ClearVariables()
            ZTeiler = GetRealPoints()
            ' Forced zero counts one extra point in every divisor that follows, e.g. 5 used rows
            ' give ZTeiler 6.
            If NullErzwingen Then ZTeiler += 1
            With Get_Summs
                ' Only used rows contribute. Powers up to x⁴ are always summed, x⁵ and x⁶ only
                ' from cubic up, x⁷ and x⁸ only for fourth degree, matching the entries each
                ' normal-equation matrix needs.
                For Zähler = 0 To UBound(Werte, 1)
                    If UsedY(Zähler) Then
                        .XX += Werte(Zähler)(0)
                        .XX2 += CDbl(Power(Werte(Zähler)(0), 2))
                        .XX3 += CDbl(Power(Werte(Zähler)(0), 3))
                        .XX4 += CDbl(Power(Werte(Zähler)(0), 4))
                        If Grad > 2 Then
                            .XX5 += CDbl(Power(Werte(Zähler)(0), 5))
                            .XX6 += CDbl(Power(Werte(Zähler)(0), 6))
                        End If
                        If Grad > 3 Then
                            .XX7 += CDbl(Power(Werte(Zähler)(0), 7))
                            .XX8 += CDbl(Power(Werte(Zähler)(0), 8))
                        End If
                        ' Σy, Σy² and the mixed sums Σxᵏy for k up to 5 form the right-hand sides
                        ' of the normal equations and the y spread.
                        .YY += Werte(Zähler)(1)
                        .YY2 += CDbl(Power(Werte(Zähler)(1), 2))
                        .XY += Werte(Zähler)(1) * Werte(Zähler)(0)
                        .XY2 += Werte(Zähler)(1) * CDbl(Power(Werte(Zähler)(0), 2))
                        .XY3 += Werte(Zähler)(1) * CDbl(Power(Werte(Zähler)(0), 3))
                        .XY4 += Werte(Zähler)(1) * CDbl(Power(Werte(Zähler)(0), 4))
                        .XY5 += Werte(Zähler)(1) * CDbl(Power(Werte(Zähler)(0), 5))
                    End If
                Next Zähler
            End With
            With Get_Sigmas
                ' Centred sums about the mean, e.g. QX2 = Σx² − (Σx)²/ZTeiler. Worked: x = 1, 2, 3
                ' and y = 2, 4, 6 give QX2 = 14 − 36/3 = 2 and QXY = 28 − 6·12/3 = 4.
                .QY2 = Get_Summs.YY2 - Power(Get_Summs.YY, 2) / ZTeiler
                .QXY = Get_Summs.XY - Get_Summs.XX * Get_Summs.YY / ZTeiler
                .QX2 = Get_Summs.XX2 - Power(Get_Summs.XX, 2) / ZTeiler
                .QX3 = Get_Summs.XX3 - Get_Summs.XX * Get_Summs.XX2 / ZTeiler
                .QX4 = Get_Summs.XX4 - Power(Get_Summs.XX2, 2) / ZTeiler
                ' SigmaX and SigmaY divide by ZTeiler, not ZTeiler − 1; SigmaXY takes |QXY| so the
                ' root stays defined for a negative covariance.
                .SigmaX = Sqrt(.QX2 / ZTeiler)
                .SigmaY = Sqrt(.QY2 / ZTeiler)
                .SigmaXY = Sqrt(Abs(.QXY) / ZTeiler)
                ' Means use ZTeiler, so with forced zero the extra count also lowers Xquer and
                ' Yquer.
                .Xquer = Get_Summs.XX / ZTeiler
                .Yquer = Get_Summs.YY / ZTeiler
            End With
            ' Regression berechnen mit Grad
            Select Case Grad
                ' Each routine writes Get_Factors for y = A + Bx + Cx² + Dx³ + Ex⁴, sets Status to
                ' Err when its system cannot be solved, and runs the outlier test for its degree
                ' on success.
                Case RegressionTyp.Linear
                    Linear()
                Case RegressionTyp.Quadratic
                    Quadratisch()
                Case RegressionTyp.Cubic
                    Kubisch()
                Case RegressionTyp.Grade4
                    VierterGrad()
                Case Else
                    Exit Sub
            End Select
            ' A failed fit keeps its error status.
            If String.Equals(Status, "Err", StringComparison.OrdinalIgnoreCase) Then Exit Sub
            ' Runs only after a successful fit, because it evaluates the polynomial from
            ' Get_Factors.
            Calc_Variance()
            With Get_Borders
                ' Limits are reset so that non-linear fits report 0 for all of them.
                .T_Wert = 0.0R
                .Nachweisgrenze = 0.0R
                .Bestimmungsgrenze = 0.0R
                .Erfassungsgrenze = 0.0R
                If Grad = RegressionTyp.Linear Then
                    ' Nachweisgrenze und Erfassungsgrenze berechnen  
                    Dim z As Integer = GetAdditionalFreiheitsgerade()
                    ' Get_Detection_Borders leaves T_Wert at the two-sided value;
                    ' GetCriticalY_Value then stores the one-sided value, so after the run T_Wert
                    ' holds the one-sided T.
                    Get_Detection_Borders(z, Significance)
                    .KritischerY_Wert = GetCriticalY_Value(z, Significance)
                End If
            End With
            ' Both flags are cleared here: a new run needs Regression assigned again, a new Values
            ' assignment alone does not start one, and without a new Used_Values all rows are
            ' used.
            RegressionIsSet = False
            UsedIsSet = False
            Status = "OK"
        Catch ex As Exception
            WriteError("Sub Berechnen", ex)
            Status = "Err"
        End Try
    End Sub
    ' Power-Operator in Visual Basic nicht korrekt
    Private Shared Function Power(Value As Double, Exponent As Integer) As Double
        ' Repeated multiplication: Power(2, 3) starts at 2, then gives 4 and 8. Exponents below 2
        ' return Value itself; the callers here pass 2 to 8.
        Power = Value
        For i As Integer = 2 To Exponent
            Power *= Value
        Next i
    End Function
    Private Sub FillUsed()
        Try
            ' Sized to Werte so every row index has a flag, and every row starts as used.
            ReDim UsedY(Werte.GetUpperBound(0))
            UsedY.Initialize()
            For i As Integer = 0 To Werte.GetUpperBound(0)
                UsedY(i) = True
            Next i
        Catch ex As Exception
            WriteError("Sub FillUsed", ex)
            Status = "Err"
        End Try
    End Sub
    ''' <summary>
    ''' Counts the True entries of UsedY over its whole length; the result is the base of ZTeiler.
    ''' </summary>
    Private Function GetRealPoints() As Integer
        Dim rP As Integer = 0
        Try
            For i As Integer = 0 To UsedY.GetUpperBound(0)
                If UsedY(i) Then
                    rP += 1
                End If
            Next
        Catch ex As Exception
            WriteError("Function GetRealPoints", ex)
            Status = "Err"
        End Try
        Return rP
    End Function
    Private Sub Linear()
        Try
            With Get_Factors
                If Not NullErzwingen Then
                    ' All x equal gives QX2 = 0, and the slope formula below would divide by it.
                    If Get_Sigmas.QX2 = 0 Then
                        .A = 0.0R
                        .B = 0.0R
                        .C = 0.0R
                        .D = 0.0R
                        .E = 0.0R
                        Status = "Err"
                        ' Sound and message only when FixedGrad is 0, the value tied to the linear
                        ' fit, and SuppressInfo is false.
                        If FixedGrad = 0 AndAlso Not SuppressInfo Then
                            Media.SystemSounds.Hand.Play()
                            Meldung = "X-Variance is zero, linear regression analysis not possible, QX2 = " & Get_Sigmas.QX2.ToString("0.000", CI) & " ,  QY2 = " & Get_Sigmas.QY2.ToString("0.000", CI)
                            MyParent.My_Error(Meldung)
                        End If
                        Exit Sub
                    End If
                    ' Faktoren berechnen
                    .B = Get_Sigmas.QXY / Get_Sigmas.QX2
                    .A = Get_Sigmas.Yquer - (.B * Get_Sigmas.Xquer)
                    .C = 0.0R
                    .D = 0.0R
                    .E = 0.0R
                    ' Ausreisser rechnen
                    Ausreißertest()
                Else
                    ' erzwungener Nullpunkt
                    If Get_Sigmas.Xquer = 0 Then
                        .A = 0.0R
                        .B = 0.0R
                        .C = 0.0R
                        .D = 0.0R
                        .E = 0.0R
                        Status = "Err"
                        If FixedGrad = 0 AndAlso Not SuppressInfo Then
                            Media.SystemSounds.Hand.Play()
                            Meldung = "Linear regression analysis not possible, QX2 = " & Get_Sigmas.QX2.ToString("0.000", CI) & " ,  QY2 = " & Get_Sigmas.QY2.ToString("0.000", CI)
                            MyParent.My_Error(Meldung)
                        End If
                        Exit Sub
                    End If
                    ' Faktoren berechnen
                    .A = 0.0R
                    .C = 0.0R
                    .D = 0.0R
                    .E = 0.0R
                    ' Through the origin B = Σxy / Σx² from the raw sums, so the extra count in
                    ' ZTeiler does not enter the slope; Σxy = 28 and Σx² = 14 give 2. Xquer = 0 is
                    ' rejected above, which covers Σx = 0.
                    .B = Get_Summs.XY / Get_Summs.XX2
                    ' Ausreisser rechnen
                    Ausreißertest()
                End If
            End With
            Status = "OK"
        Catch ex As Exception
            WriteError("Sub Linear", ex)
            Status = "Err"
        End Try
    End Sub
    Private Sub Quadratisch()
        Try
            If Not NullErzwingen Then
                With Get_Summs
                    ' Normal equations of y = A + Bx + Cx² written row by row: [ZTeiler Σx Σx²; Σx
                    ' Σx² Σx³; Σx² Σx³ Σx⁴]·[A B C] = [Σy Σxy Σx²y]. Determinante1, 2 and 3
                    ' replace column 1, 2 and 3 with the right-hand side.
                    Determinante0 = Determinante(ZTeiler, .XX, .XX2, .XX, .XX2, .XX3, .XX2, .XX3, .XX4)
                    Determinante1 = Determinante(.YY, .XX, .XX2, .XY, .XX2, .XX3, .XY2, .XX3, .XX4)
                    Determinante2 = Determinante(ZTeiler, .YY, .XX2, .XX, .XY, .XX3, .XX2, .XY2, .XX4)
                    Determinante3 = Determinante(ZTeiler, .XX, .YY, .XX, .XX2, .XY, .XX2, .XX3, .XY2)
                End With
                With Get_Factors
                    ' Only an exact zero determinant stops the fit here; the coefficients are
                    ' zeroed so nothing from the failed system remains.
                    If Determinante0 = 0 Then
                        .A = 0.0R
                        .B = 0.0R
                        .C = 0.0R
                        .D = 0.0R
                        .E = 0.0R
                        Status = "Err"
                        ' Reported only when FixedGrad is 1, the value tied to the quadratic fit.
                        If FixedGrad = 1 AndAlso Not SuppressInfo Then
                            Media.SystemSounds.Hand.Play()
                            Meldung = "Determinante is zero, quadratic regression analysis not possible, D0 = " & Determinante0.ToString("0.000", CI) & " ,  D1 = " & Determinante1.ToString("0.000", CI) &
                                " , D2 = " & Determinante2.ToString("0.000", CI) & " ,  D3 = " & Determinante3.ToString("0.000", CI)
                            MyParent.My_Error(Meldung)
                        End If
                        Exit Sub
                    End If
                    ' Faktoren berechnen
                    .A = Determinante1 / Determinante0
                    .B = Determinante2 / Determinante0
                    .C = Determinante3 / Determinante0
                    .D = 0.0R
                    .E = 0.0R
                    Status = "OK"
                    ' Ausreisser rechnen
                End With
                ' The quadratic outlier test measures residuals in the y direction.
                Ausreißertest2()
            Else
                ' erzwungener Nullpunkt
                With Get_Summs
                    ' Through the origin A drops out, leaving [Σx² Σx³; Σx³ Σx⁴]·[B C] = [Σxy
                    ' Σx²y]; Determinante1 stays 0 because A is fixed at 0.
                    Determinante0 = DeterminanteC(.XX2, .XX3, .XX3, .XX4)
                    Determinante1 = 0.0R
                    Determinante2 = DeterminanteC(.XY, .XX3, .XY2, .XX4)
                    Determinante3 = DeterminanteC(.XX2, .XY, .XX3, .XY2)
                End With
                With Get_Factors
                    If Determinante0 = 0 Then
                        .A = 0.0R
                        .B = 0.0R
                        .C = 0.0R
                        .D = 0.0R
                        .E = 0.0R
                        Status = "Err"
                        If FixedGrad = 1 AndAlso Not SuppressInfo Then
                            Media.SystemSounds.Hand.Play()
                            Meldung = "Determinante is zero, quadratic regression analysis not possible, D0 = " & Determinante0.ToString("0.000", CI) & " ,  D1 = " & Determinante1.ToString("0.000", CI) &
                                " , D2 = " & Determinante2.ToString("0.000", CI) & " ,  D3 = " & Determinante3.ToString("0.000", CI)
                            MyParent.My_Error(Meldung)
                        End If
                        Exit Sub
                    End If
                    ' Faktoren berechnen
                    .A = 0.0R
                    .D = 0.0R
                    .E = 0.0R
                    .B = Determinante2 / Determinante0
                    .C = Determinante3 / Determinante0
                    Status = "OK"
                    ' Ausreisser rechnen          
                End With
                Ausreißertest2()
            End If
            Status = "OK"
        Catch ex As Exception
            WriteError("Sub Quadratisch", ex)
            Status = "Err"
        End Try
    End Sub
    Private Sub Kubisch()
        Try
            If Not NullErzwingen Then
                With Get_Summs
                    ' 4×4 normal equations for y = A + Bx + Cx² + Dx³ with entry (i, j) = Σx^(i+j)
                    ' for i, j from 0 to 3; Determinante1 to 4 replace one column each with [Σy
                    ' Σxy Σx²y Σx³y].
                    Determinante0 = DeterminanteA(ZTeiler, .XX, .XX2, .XX3, .XX, .XX2, .XX3, .XX4, .XX2, .XX3, .XX4, .XX5, .XX3, .XX4, .XX5, .XX6)
                    Determinante1 = DeterminanteA(.YY, .XX, .XX2, .XX3, .XY, .XX2, .XX3, .XX4, .XY2, .XX3, .XX4, .XX5, .XY3, .XX4, .XX5, .XX6)
                    Determinante2 = DeterminanteA(ZTeiler, .YY, .XX2, .XX3, .XX, .XY, .XX3, .XX4, .XX2, .XY2, .XX4, .XX5, .XX3, .XY3, .XX5, .XX6)
                    Determinante3 = DeterminanteA(ZTeiler, .XX, .YY, .XX3, .XX, .XX2, .XY, .XX4, .XX2, .XX3, .XY2, .XX5, .XX3, .XX4, .XY3, .XX6)
                    Determinante4 = DeterminanteA(ZTeiler, .XX, .XX2, .YY, .XX, .XX2, .XX3, .XY, .XX2, .XX3, .XX4, .XY2, .XX3, .XX4, .XX5, .XY3)
                End With
                With Get_Factors
                    ' Reported below only when FixedGrad is 2, the value tied to the cubic fit.
                    If Determinante0 = 0 Then
                        .A = 0.0R
                        .B = 0.0R
                        .C = 0.0R
                        .D = 0.0R
                        .E = 0.0R
                        Status = "Err"
                        If FixedGrad = 2 AndAlso Not SuppressInfo Then
                            Media.SystemSounds.Hand.Play()
                            Meldung = "Determinante is zero, cubic regression analysis not possible, D0 = " & Determinante0.ToString("0.000", CI) & " ,  D1 = " & Determinante1.ToString("0.000", CI) &
                                " , D2 = " & Determinante2.ToString("0.000", CI) & " ,  D3 = " & Determinante3.ToString("0.000", CI) & " , D4 = " & Determinante4.ToString("0.000", CI)
                            MyParent.My_Error(Meldung)
                        End If
                        Exit Sub
                    End If
                    ' Faktoren berechnen
                    .A = Determinante1 / Determinante0
                    .B = Determinante2 / Determinante0
                    .C = Determinante3 / Determinante0
                    .D = Determinante4 / Determinante0
                    .E = 0.0R
                    ' Ausreisser rechnen
                End With
                Ausreißertest3()
            Else
                ' erzwungener Nullpunkt
                With Get_Summs
                    ' Through the origin the constant column and row drop out, leaving a 3×3
                    ' system for B, C and D with entries Σx² to Σx⁶, solved by the same
                    ' column-replacement scheme.
                    Determinante0 = Determinante(.XX2, .XX3, .XX4,
                                                  .XX3, .XX4, .XX5,
                                                  .XX4, .XX5, .XX6)
                    Determinante1 = 0.0R
                    Determinante2 = Determinante(.XY, .XX3, .XX4,
                                                  .XY2, .XX4, .XX5,
                                                  .XY3, .XX5, .XX6)
                    Determinante3 = Determinante(.XX2, .XY, .XX4,
                                                  .XX3, .XY2, .XX5,
                                                  .XX4, .XY3, .XX6)
                    Determinante4 = Determinante(.XX2, .XX3, .XY,
                                                  .XX3, .XX4, .XY2,
                                                  .XX4, .XX5, .XY3)
                End With
                With Get_Factors
                    If Determinante0 = 0 Then
                        .A = 0.0R
                        .B = 0.0R
                        .C = 0.0R
                        .D = 0.0R
                        .E = 0.0R
                        Status = "Err"
                        If FixedGrad = 2 AndAlso Not SuppressInfo Then
                            Media.SystemSounds.Hand.Play()
                            Meldung = "Determinante is zero, cubic regression analysis not possible, D0 = " & Determinante0.ToString("0.000", CI) & " ,  D1 = " & Determinante1.ToString("0.000", CI) &
                                " , D2 = " & Determinante2.ToString("0.000", CI) & " ,  D3 = " & Determinante3.ToString("0.000", CI) & " , D4 = " & Determinante4.ToString("0.000", CI)
                            MyParent.My_Error(Meldung)
                        End If
                        Exit Sub
                    End If
                    ' Faktoren berechnen
                    .A = 0.0R
                    .B = Determinante2 / Determinante0
                    .C = Determinante3 / Determinante0
                    .D = Determinante4 / Determinante0
                    .E = 0.0R
                    ' Ausreisser rechnen          
                End With
                Ausreißertest3()
            End If
            Status = "OK"
        Catch ex As Exception
            WriteError("Sub Kubisch", ex)
            Status = "Err"
        End Try
    End Sub
    Private Sub VierterGrad()
        Try
            If Not NullErzwingen Then
                With Get_Summs
                    ' 5×5 normal equations for the fourth-degree polynomial with entries Σx⁰ to
                    ' Σx⁸; Determinante1 to 5 replace columns 1 to 5 with [Σy Σxy Σx²y Σx³y Σx⁴y].
                    Determinante0 = DeterminanteB(ZTeiler, .XX, .XX2, .XX3, .XX4,
                                                   .XX, .XX2, .XX3, .XX4, .XX5,
                                                   .XX2, .XX3, .XX4, .XX5, .XX6,
                                                   .XX3, .XX4, .XX5, .XX6, .XX7,
                                                   .XX4, .XX5, .XX6, .XX7, .XX8)
                    Determinante1 = DeterminanteB(.YY, .XX, .XX2, .XX3, .XX4,
                                                   .XY, .XX2, .XX3, .XX4, .XX5,
                                                   .XY2, .XX3, .XX4, .XX5, .XX6,
                                                   .XY3, .XX4, .XX5, .XX6, .XX7,
                                                   .XY4, .XX5, .XX6, .XX7, .XX8)
                    Determinante2 = DeterminanteB(ZTeiler, .YY, .XX2, .XX3, .XX4,
                                                   .XX, .XY, .XX3, .XX4, .XX5,
                                                   .XX2, .XY2, .XX4, .XX5, .XX6,
                                                   .XX3, .XY3, .XX5, .XX6, .XX7,
                                                   .XX4, .XY4, .XX6, .XX7, .XX8)
                    Determinante3 = DeterminanteB(ZTeiler, .XX, .YY, .XX3, .XX4,
                                                   .XX, .XX2, .XY, .XX4, .XX5,
                                                   .XX2, .XX3, .XY2, .XX5, .XX6,
                                                   .XX3, .XX4, .XY3, .XX6, .XX7,
                                                   .XX4, .XX5, .XY4, .XX7, .XX8)
                    Determinante4 = DeterminanteB(ZTeiler, .XX, .XX2, .YY, .XX4,
                                                   .XX, .XX2, .XX3, .XY, .XX5,
                                                   .XX2, .XX3, .XX4, .XY2, .XX6,
                                                   .XX3, .XX4, .XX5, .XY3, .XX7,
                                                   .XX4, .XX5, .XX6, .XY4, .XX8)
                    Determinante5 = DeterminanteB(ZTeiler, .XX, .XX2, .XX3, .YY,
                                                   .XX, .XX2, .XX3, .XX4, .XY,
                                                   .XX2, .XX3, .XX4, .XX5, .XY2,
                                                   .XX3, .XX4, .XX5, .XX6, .XY3,
                                                   .XX4, .XX5, .XX6, .XX7, .XY4)
                End With
                With Get_Factors
                    ' Reported below only when FixedGrad is 3, the value tied to the fourth-degree
                    ' fit.
                    If Determinante0 = 0 Then
                        .A = 0.0R
                        .B = 0.0R
                        .C = 0.0R
                        .D = 0.0R
                        .E = 0.0R
                        Status = "Err"
                        If FixedGrad = 3 AndAlso Not SuppressInfo Then
                            Media.SystemSounds.Hand.Play()
                            Meldung = "Determinante is zero, 4th-grade regression analysis not possible, D0 = " & Determinante0.ToString("0.000", CI) & " ,  D1 = " & Determinante1.ToString("0.000", CI) &
                                " , D2 = " & Determinante2.ToString("0.000", CI) & " ,  D3 = " & Determinante3.ToString("0.000", CI) & " , D4 = " & Determinante4.ToString("0.000", CI) & " , D5 = " & Determinante5.ToString("0.000", CI)
                            MyParent.My_Error(Meldung)
                        End If
                        Exit Sub
                    End If
                    ' Faktoren berechnen
                    .A = Determinante1 / Determinante0
                    .B = Determinante2 / Determinante0
                    .C = Determinante3 / Determinante0
                    .D = Determinante4 / Determinante0
                    .E = Determinante5 / Determinante0
                    ' Ausreisser rechnen
                End With
                Ausreißertest4()
            Else
                ' erzwungener Nullpunkt
                With Get_Summs
                    ' Through the origin a 4×4 system for B to E remains, with entries Σx² to Σx⁸.
                    Determinante0 = DeterminanteA(.XX2, .XX3, .XX4, .XX5,
                                                   .XX3, .XX4, .XX5, .XX6,
                                                   .XX4, .XX5, .XX6, .XX7,
                                                   .XX5, .XX6, .XX7, .XX8)
                    Determinante1 = 0.0R
                    Determinante2 = DeterminanteA(.XY, .XX3, .XX4, .XX5,
                                                   .XY2, .XX4, .XX5, .XX6,
                                                   .XY3, .XX5, .XX6, .XX7,
                                                   .XY4, .XX6, .XX7, .XX8)
                    Determinante3 = DeterminanteA(.XX2, .XY, .XX4, .XX5,
                                                   .XX3, .XY2, .XX5, .XX6,
                                                   .XX4, .XY3, .XX6, .XX7,
                                                   .XX5, .XY4, .XX7, .XX8)
                    Determinante4 = DeterminanteA(.XX2, .XX3, .XY, .XX5,
                                                   .XX3, .XX4, .XY2, .XX6,
                                                   .XX4, .XX5, .XY3, .XX7,
                                                   .XX5, .XX6, .XY4, .XX8)
                    Determinante5 = DeterminanteA(.XX2, .XX3, .XX4, .XY,
                                                   .XX3, .XX4, .XX5, .XY2,
                                                   .XX4, .XX5, .XX6, .XY3,
                                                   .XX5, .XX6, .XX7, .XY4)
                End With
                With Get_Factors
                    If Determinante0 = 0 Then
                        .A = 0.0R
                        .B = 0.0R
                        .C = 0.0R
                        .D = 0.0R
                        .E = 0.0R
                        ' Written in capitals; Berechnen's check ignores case, so this stops the
                        ' run just like "Err".
                        Status = "ERR"
                        If FixedGrad = 3 AndAlso Not SuppressInfo Then
                            Media.SystemSounds.Hand.Play()
                            Meldung = "Determinante is zero, 4th-grade regression analysis not possible, D0 = " & Determinante0.ToString("0.000", CI) & " ,  D1 = " & Determinante1.ToString("0.000", CI) &
                                " , D2 = " & Determinante2.ToString("0.000", CI) & " ,  D3 = " & Determinante3.ToString("0.000", CI) & " , D4 = " & Determinante4.ToString("0.000", CI) & " , D5 = " & Determinante5.ToString("0.000", CI)
                            MyParent.My_Error(Meldung)
                        End If
                        Exit Sub
                    End If
                    ' Faktoren berechnen
                    .A = 0.0R
                    .B = Determinante2 / Determinante0
                    .C = Determinante3 / Determinante0
                    .D = Determinante4 / Determinante0
                    .E = Determinante5 / Determinante0
                    ' Ausreisser rechnen          
                End With
                Ausreißertest4()
            End If
            Status = "OK"
        Catch ex As Exception
            WriteError("Sub VierterGrad", ex)
            Status = "Err"
        End Try
    End Sub
    ''' <summary>
    ''' Sums the squared residuals Sxy2 = Σ(y − ŷ)² and the total spread Sy2 = Σ(y − Yquer)² over
    ''' used rows, then per degree sets the residual deviation, variance, Korrelation slot and slope
    ''' EM, and finally the Verfahrens values.
    ''' </summary>
    Private Sub Calc_Variance()
        'Reststreuung berechnen
        Dim Sxy2 As Double = 0.0R
        Dim Sy2 As Double = 0.0R
        Dim Ycalc As Double
        Try
            Ycalc = 0.0R
            Get_Sigmas.Varianz = 0.0R
            For Zähler = 0 To UBound(Werte, 1)
                If UsedY(Zähler) Then
                    ' Evaluates all five coefficients; the unused higher ones are 0 for lower
                    ' degrees, so one formula serves every degree.
                    Ycalc = (Get_Factors.E * System.Math.Pow(Werte(Zähler)(0), 4)) + (Get_Factors.D * System.Math.Pow(Werte(Zähler)(0), 3)) + (Get_Factors.C * System.Math.Pow(Werte(Zähler)(0), 2)) + (Get_Factors.B * Werte(Zähler)(0)) + Get_Factors.A
                    Sxy2 += System.Math.Pow(Werte(Zähler)(1) - Ycalc, 2)
                    Sy2 += System.Math.Pow(Werte(Zähler)(1) - Get_Sigmas.Yquer, 2)
                End If
            Next Zähler
            ' Zero x or y spread ends the method here with Err before any deviation is computed,
            ' so Abweichungen keeps the zeros set by ClearVariables.
            If (Get_Sigmas.SigmaX = 0) OrElse (Get_Sigmas.SigmaY = 0) Then
                Status = "Err"
                Exit Sub
            End If
        Catch ex As Exception
            ' The logged text carries the exception; MyParent.My_Error then receives the short
            ' form, and execution continues into the degree-specific part.
            Meldung = "SquareRoot=0; Sub Calc_Variance, Class clsRegression" & vbNewLine & ex.ToString
            WriteError(Meldung, ex)
            Meldung = "SquareRoot=0!"
            MyParent.My_Error(Meldung)
        End Try
        Select Case Grad
            Case RegressionTyp.Linear
                ' Linear: Sy1 = √(Sxy2/(ZTeiler − 2)). Worked: 7 used rows with Sxy2 = 1.25 give
                ' √(1.25/5) = √0.25 = 0.5.
                Abweichungen.Sy1 = Sqrt(Sxy2 / (ZTeiler - 2))
                ' The intercept deviation grows with the distance of Xquer from 0 relative to the
                ' x spread QX2.
                Abweichungen.SF0a = Abweichungen.Sy1 * Sqrt((1 / ZTeiler) + (Get_Sigmas.Xquer ^ 2 / Get_Sigmas.QX2))
                Abweichungen.SF1a = Abweichungen.Sy1 / Sqrt(Get_Sigmas.QX2)
                ' Through the origin the slope B = Σxy/Σx² has the deviation Sy1/√Σx²; the
                ' intercept is fixed at zero, so SF0b stays zero.
                Abweichungen.SF1b = Abweichungen.Sy1 / Sqrt(Get_Summs.XX2)
                ' Worked: Sxy2 = 1 and Sy2 = 20 give 1 − 0.05 = 0.95.
                Korrelation(0) = 1 - (Sxy2 / Sy2)
                ' For the line the variance divides by ZTeiler, while the higher degrees divide by
                ' ZTeiler minus the degree.
                Get_Sigmas.Varianz = Sxy2 / ZTeiler
                ' A line has the same slope everywhere, so EM is simply B.
                EM = Get_Factors.B
            Case RegressionTyp.Quadratic
                ' Needs ZTeiler above 3, more points than the three coefficients; otherwise Sy1
                ' and Varianz stay 0 and EM is not assigned here.
                If ZTeiler > (RegressionTyp.Cubic) Then
                    Abweichungen.Sy1 = Sqrt(Sxy2 / (ZTeiler - RegressionTyp.Cubic))
                    Abweichungen.SF1a = Abweichungen.Sy1 / Sqrt(Get_Sigmas.QX2)
                    Get_Sigmas.Varianz = Sxy2 / (ZTeiler - RegressionTyp.Quadratic)
                    Korrelation(RegressionTyp.Quadratic - 1) = 1 - (Sxy2 / Sy2)
                    ' EM is the derivative B + 2C·x at x = Xquer; worked: B = 1, C = 0.5 and Xquer
                    ' = 2 give 1 + 2·0.5·2 = 3.
                    EM = Abs(Get_Factors.B + (2 * Get_Factors.C * Get_Sigmas.Xquer))
                End If
            Case RegressionTyp.Cubic
                Try
                    ' Needs ZTeiler above 4, more points than the four coefficients.
                    If ZTeiler > RegressionTyp.Grade4 Then
                        Abweichungen.Sy1 = Sqrt(Sxy2 / (ZTeiler - 4))
                        Abweichungen.SF1a = Abweichungen.Sy1 / Sqrt(Get_Sigmas.QX2)
                        Get_Sigmas.Varianz = Sxy2 / (ZTeiler - 3)
                        Korrelation(2) = 1 - (Sxy2 / Sy2)
                        ' Derivative B + 2C·x + 3D·x² at Xquer, taken as an absolute value.
                        EM = Abs(Get_Factors.B + (2 * Get_Factors.C * Get_Sigmas.Xquer) + (3 * Get_Factors.D * Get_Sigmas.Xquer ^ 2))
                    End If
                Catch ex As Exception
                    ' Reporting only when FixedGrad is 2, and only for a zero EM or a zero B.
                    If FixedGrad = 2 Then
                        If EM = 0 Then
                            Meldung = "EM=0; Sub Calc_Variance, Class clsRegression" & vbNewLine & ex.ToString
                            WriteError(Meldung, Nothing)
                            Meldung = "EM=0!"
                            MyParent.My_Error(Meldung)
                        End If
                        If Get_Factors.B = 0 Then
                            Meldung = "B=0; Sub Calc_Variance, Class clsRegression" & vbNewLine & ex.ToString
                            WriteError(Meldung, Nothing)
                            Meldung = "B=0!"
                            MyParent.My_Error(Meldung)
                        End If
                    End If
                End Try
            Case RegressionTyp.Grade4
                Try
                    ' Needs ZTeiler above 5, more points than the five coefficients.
                    If ZTeiler > 5 Then
                        Abweichungen.Sy1 = Sqrt(Sxy2 / (ZTeiler - 5))
                        Get_Sigmas.Varianz = Sxy2 / (ZTeiler - 4)
                        Korrelation(3) = 1 - (Sxy2 / Sy2)
                        ' Derivative B + 2C·x + 3D·x² + 4E·x³ at Xquer, taken as an absolute
                        ' value.
                        EM = Abs(Get_Factors.B + (2 * Get_Factors.C * Get_Sigmas.Xquer) + (3 * Get_Factors.D * Get_Sigmas.Xquer ^ 2) + (4 * Get_Factors.E * Get_Sigmas.Xquer ^ 3))
                    End If
                Catch ex As Exception
                    If FixedGrad = 3 Then
                        If EM = 0 Then
                            Meldung = "EM=0; Sub Calc_Variance, Class clsRegression" & vbNewLine & ex.ToString
                            WriteError(Meldung, Nothing)
                            Meldung = "EM=0!"
                            MyParent.My_Error(Meldung)
                        End If
                        If Get_Factors.B = 0 Then
                            Meldung = "B=0; Sub Calc_Variance, Class clsRegression" & vbNewLine & ex.ToString
                            WriteError(Meldung, Nothing)
                            Meldung = "B=0!"
                            MyParent.My_Error(Meldung)
                        End If
                    End If
                End Try
        End Select
        'Verfahrensvarianz
        Try
            ' VerfStAbw = |Sy1/EM| and VerfVarKoeff = VerfStAbw·100/Xquer; worked: Sy1 = 0.5, EM =
            ' 2 and Xquer = 5 give 0.25 and 5. A zero EM or Xquer yields 1 for both instead of a
            ' division by zero.
            If (EM <> 0) AndAlso (Get_Sigmas.Xquer <> 0) Then
                Abweichungen.VerfStAbw = Abs(Abweichungen.Sy1 / EM)
                Abweichungen.VerfVarKoeff = (Abweichungen.VerfStAbw * 100) / Get_Sigmas.Xquer
            Else
                Abweichungen.VerfStAbw = 1.0R : Abweichungen.VerfVarKoeff = 1.0R
            End If
            Status = "OK"
        Catch ex As Exception
            WriteError("Sub Calc_Variance", ex)
            Status = "Err"
        End Try
    End Sub
    ''' <summary>
    ''' Zeroes every field of the five result holders but not Korrelation, EM, Get_Outliers or the
    ''' determinant fields; Status becomes empty.
    ''' </summary>
    Private Sub ClearVariables()
        ' clear Regression summs
        With Get_Summs
            .XX = 0.0R
            .XX2 = 0.0R
            .XX3 = 0.0R
            .XX4 = 0.0R
            .XX5 = 0.0R
            .XX6 = 0.0R
            .XX7 = 0.0R
            .XX8 = 0.0R
            .YY = 0.0R
            .YY2 = 0.0R
            .XY = 0.0R
            .XY2 = 0.0R
            .XY3 = 0.0R
            .XY4 = 0.0R
            .XY5 = 0.0R
        End With
        ' clear Standard-abweichungen
        With Abweichungen
            .VerfStAbw = 0.0R
            .VerfVarKoeff = 0.0R
            .Sx1 = 0.0R
            .Sy1 = 0.0R
            .SF0a = 0.0R
            .SF1a = 0.0R
            .SF0b = 0.0R
            .SF1b = 0.0R
        End With
        ' clear Sigmas 
        With Get_Sigmas
            .Xquer = 0.0R
            .Yquer = 0.0R
            .SigmaXY = 0.0R
            .SigmaY = 0.0R
            .SigmaX = 0.0R
            .QX2 = 0.0R
            .QY2 = 0.0R
            .QXY = 0.0R
            .QX4 = 0.0R
            .QX3 = 0.0R
            .Varianz = 0.0R
        End With
        ' clear border
        With Get_Borders
            .Bestimmungsgrenze = 0.0R
            .Nachweisgrenze = 0.0R
            .Erfassungsgrenze = 0.0R
            .KritischerY_Wert = 0.0R
            .T_Wert = 0.0R
        End With
        ' clear factors
        With Get_Factors
            .A = 0.0R
            .B = 0.0R
            .C = 0.0R
            .E = 0.0R
            .D = 0.0R
        End With
        Status = String.Empty
    End Sub
    ''' <summary>
    ''' Outside access to the T lookup: Seite 2 selects the two-sided values, any other value the
    ''' one-sided ones, and Significance is read from the property.
    ''' </summary>
    Friend Function Calc_T(F As Integer, Seite As Integer) As Double
        Calc_T = Get_T_Value(F, Seite)
    End Function
    Private Function Get_T_Value(F As Integer, Seite As Integer) As Double
        Try
            Dim idx As Integer = 0
            ' F from 6 to 30 is served from the table at row F − 5, e.g. F = 10 reads row 5.
            If (F < 31 AndAlso F > 5) Then
                ' Two-sided columns sit one position right of the one-sided column for the same
                ' Significance. Worked: F = 10 at 0.05 gives 1.812 one-sided (column 1) and 2.228
                ' two-sided (column 2). Select Case on a Double matches only exact values; any
                ' other Significance keeps column 0.
                If Seite = 2 Then
                    Select Case Significance
                        Case 0.1
                            idx = 1
                        Case 0.05
                            idx = 2
                        Case 0.025
                            idx = 3
                        Case 0.01
                            idx = 4
                        Case 0.005
                            idx = 5
                        Case 0.001
                            idx = 6
                    End Select
                Else
                    Select Case Significance
                        Case 0.1
                            idx = 0
                        Case 0.05
                            idx = 1
                        Case 0.025
                            idx = 2
                        Case 0.01
                            idx = 3
                        Case 0.005
                            idx = 4
                        Case 0.001
                            idx = 5
                    End Select
                End If
                Get_T_Value = t_values(F - 5)(idx)
                Exit Function
            End If
            ' Outside 6 to 30 the fitted curves below are used, rounded to 4 decimals.
            If Seite = 2 Then
                Return Math.Round(Get_T2_Value(F), 4)
            Else
                Return Math.Round(Get_T1_Value(F), 4)
            End If
        Catch ex As Exception
            WriteError("Function Get_T_Value, F = " & F.ToString(CI) & ", Seite = " & Seite.ToString(CI), ex)
            Status = "Err"
        End Try
        ' Reached only after an exception, returning 1.
        Return 1.0R
    End Function
    ''' <summary>
    ''' Piecewise fitted polynomials in F for the one-sided case: F below 13, 13 to 100, and above
    ''' 101. Worked: Significance 0.05 and F = 4 give 0.0976 − 0.5504 + 2.5647 = 2.1119.
    ''' Significance values without their own Case, such as 0.025, use the Case Else curves, and an
    ''' F matching no branch, such as 101, returns the initial 1.
    ''' </summary>
    Private Function Get_T1_Value(F As Integer) As Double
        Get_T1_Value = 1.0R
        Try
            Select Case Significance
                Case 0.1
                    If F < 13 Then
                        Get_T1_Value = 0.003 * F ^ 2 - 0.0681 * F + 1.7484
                    End If
                    If F > 12 AndAlso F < 101 Then
                        Get_T1_Value = 0.00002 * F ^ 2 - 0.0025 * F + 1.3728
                    End If
                    If F > 101 Then
                        Get_T1_Value = -0.000004 * F + 1.2851
                    End If
                Case 0.05
                    If F < 13 Then
                        Get_T1_Value = 0.0061 * F ^ 2 - 0.1376 * F + 2.5647
                    End If
                    If F > 12 AndAlso F < 101 Then
                        Get_T1_Value = 0.00003 * F ^ 2 - 0.0045 * F + 1.811
                    End If
                    If F > 101 Then
                        Get_T1_Value = -0.00001 * F + 1.6562
                    End If
                Case 0.01
                    If F < 13 Then
                        Get_T1_Value = -0.0033 * F ^ 3 + 0.0983 * F ^ 2 - 1.0265 * F + 6.4747
                    End If
                    If F > 12 AndAlso F < 101 Then
                        Get_T1_Value = 0.000000045 * F ^ 4 - 0.00001 * F ^ 3 + 0.001 * F ^ 2 - 0.00424 * F + 3.0479
                    End If
                    If F > 101 Then
                        Get_T1_Value = -0.00003 * F + 2.3535
                    End If
                Case 0.005
                    If F < 13 Then
                        Get_T1_Value = 0.0008 * F ^ 4 - 0.0313 * F ^ 3 + 0.4518 * F ^ 2 - 3.0229 * F + 11.243
                    End If
                    If F > 12 AndAlso F < 101 Then
                        Get_T1_Value = 0.00000006 * F ^ 4 - 0.00002 * F ^ 3 + 0.0014 * F ^ 2 - 0.0582 * F + 3.5583
                    End If
                    If F > 101 Then
                        Get_T1_Value = -0.00004 * F + 2.6117
                    End If
                Case 0.001
                    If F < 13 Then
                        Get_T1_Value = 0.0019 * F ^ 4 - 0.0742 * F ^ 3 + 1.0698 * F ^ 2 - 7.0535 * F + 22.511
                    End If
                    If F > 12 AndAlso F < 101 Then
                        Get_T1_Value = 0.0000001 * F ^ 4 - 0.00003 * F ^ 3 + 0.0026 * F ^ 2 - 0.1037 * F + 4.8178
                    End If
                    If F > 101 Then
                        Get_T1_Value = -0.00006 * F + 3.1502
                    End If
                Case Else
                    If F < 13 Then
                        Get_T1_Value = 0.0061 * F ^ 2 - 0.1376 * F + 2.5647
                    End If
                    If F > 12 AndAlso F < 101 Then
                        Get_T1_Value = 0.00003 * F ^ 2 - 0.0041 * F + 1.8023
                    End If
                    If F > 101 Then
                        Get_T1_Value = -0.00001 * F + 1.6562
                    End If
            End Select
        Catch ex As Exception
            WriteError("Function Get_T1_Value, F = " & F.ToString(CI), ex)
            Status = "Err"
        End Try
    End Function
    ''' <summary>
    ''' Same piecewise scheme for the two-sided case. Worked: Significance 0.05 and F = 4 give
    ''' 0.1728 − 0.9596 + 3.5274 = 2.7406. An F matching no branch, such as 101, returns the initial
    ''' 1.
    ''' </summary>
    Private Function Get_T2_Value(F As Integer) As Double
        Get_T2_Value = 1.0R
        Try
            Select Case Significance
                Case 0.1
                    If F < 13 Then
                        Get_T2_Value = 0.0061 * F ^ 2 - 0.1376 * F + 2.5647
                    End If
                    If F > 12 AndAlso F < 101 Then
                        Get_T2_Value = 0.00003 * F ^ 2 - 0.0041 * F + 1.8023
                    End If
                    If F > 101 Then
                        Get_T2_Value = -0.00001 * F + 1.6562
                    End If
                Case 0.05
                    If F < 13 Then
                        Get_T2_Value = 0.0108 * F ^ 2 - 0.2399 * F + 3.5274
                    End If
                    If F > 12 AndAlso F < 101 Then
                        Get_T2_Value = -0.000001 * F ^ 3 + 0.0002 * F ^ 2 - 0.0143 * F + 2.3011
                    End If
                    If F > 101 Then
                        Get_T2_Value = -0.00002 * F + 1.9774
                    End If
                Case 0.01
                    If F < 13 Then
                        Get_T2_Value = 0.0008 * F ^ 4 - 0.0313 * F ^ 3 + 0.4528 * F ^ 2 - 3.0229 * F + 11.243
                    End If
                    If F > 12 AndAlso F < 101 Then
                        Get_T2_Value = 0.00000005 * F ^ 4 - 0.00001 * F ^ 3 + 0.0013 * F ^ 2 - 0.0531 * F + 3.505
                    End If
                    If F > 101 Then
                        Get_T2_Value = -0.00004 * F + 2.6117
                    End If
                Case 0.005
                    If F < 13 Then
                        Get_T2_Value = 0.0012 * F ^ 4 - 0.0473 * F ^ 3 + 0.6797 * F ^ 2 - 4.4895 * F + 15.386
                    End If
                    If F > 12 AndAlso F < 101 Then
                        Get_T2_Value = 0.00000007 * F ^ 4 - 0.00002 * F ^ 3 + 0.0017 * F ^ 2 - 0.0698 * F + 4.0182
                    End If
                    If F > 101 Then
                        Get_T2_Value = -0.00005 * F + 2.8528
                    End If
                Case 0.001
                    If F < 13 Then
                        Get_T2_Value = 0.0029 * F ^ 4 - 0.1097 * F ^ 3 + 1.5561 * F ^ 2 - 10.668 * F + 30.246
                    End If
                    If F > 12 AndAlso F < 101 Then
                        Get_T2_Value = 0.0000001 * F ^ 4 - 0.00003 * F ^ 3 + 0.0029 * F ^ 2 - 0.119 * F + 5.3181
                    End If
                    If F > 101 Then
                        Get_T2_Value = -0.00008 * F + 3.3619
                    End If
                Case Else
                    If F < 13 Then
                        Get_T2_Value = 0.0061 * F ^ 2 - 0.1376 * F + 2.5647
                    End If
                    If F > 12 AndAlso F < 101 Then
                        Get_T2_Value = 0.00003 * F ^ 2 - 0.0041 * F + 1.8023
                    End If
                    If F > 101 Then
                        Get_T2_Value = -0.00001 * F + 1.6562
                    End If
            End Select
        Catch ex As Exception
            WriteError("Function Get_T2_Value, F = " & F.ToString(CI), ex)
            Status = "Err"
        End Try
    End Function
    ''' <summary>
    ''' Every limit divides by B, so a zero slope gives zeros and Err. Nachweisgrenze uses the
    ''' one-sided T with F = ZTeiler − 2, Erfassungsgrenze is twice it, and Bestimmungsgrenze uses
    ''' the two-sided T, a factor 3 and the term (3·Nachweisgrenze − Xquer)². The Significance
    ''' parameter appears only in the error text; Get_T_Value reads the class property.
    ''' </summary>
    Private Function Get_Detection_Borders(z As Integer, Significance As Double) As Boolean
        Try
            With Get_Borders
                If Get_Factors.B <> 0 Then
                    .T_Wert = Get_T_Value((ZTeiler - 2), 1)
                    ' Worked: Sy1 = 0.5, T = 2, B = 2, z = 1, ZTeiler = 10, Xquer = 5, QX2 = 100
                    ' give 0.5·√(1 + 0.1 + 0.25) ≈ 0.581, so Erfassungsgrenze ≈ 1.162.
                    .Nachweisgrenze = ((Abweichungen.Sy1 * .T_Wert) / Get_Factors.B) * Sqrt((1 / z) + (1 / ZTeiler) + (Get_Sigmas.Xquer ^ 2 / Get_Sigmas.QX2))
                    .Nachweisgrenze = Abs(.Nachweisgrenze)
                    .Erfassungsgrenze = 2 * .Nachweisgrenze
                    .Erfassungsgrenze = Abs(.Erfassungsgrenze)
                    .T_Wert = Get_T_Value((ZTeiler - 2), 2)
                    .Bestimmungsgrenze = (3 * Abweichungen.Sy1 * .T_Wert / Get_Factors.B) * Sqrt((1 / z) + (1 / ZTeiler) + ((3 * .Nachweisgrenze - Get_Sigmas.Xquer) ^ 2 / Get_Sigmas.QX2))
                    .Bestimmungsgrenze = Abs(.Bestimmungsgrenze)
                    Status = "OK"
                Else
                    .Nachweisgrenze = 0.0R : .Erfassungsgrenze = 0.0R
                    .Bestimmungsgrenze = 0.0R
                    Status = "Err"
                End If
            End With
            ' Returns True even when B is 0; only an exception gives False.
            Get_Detection_Borders = True
        Catch ex As Exception
            WriteError("Function Get_Detection_Border, z = " & z.ToString(CI) & ", Significance = " & Significance.ToString(CI), ex)
            Status = "Err"
            Get_Detection_Borders = False
        End Try
    End Function
    ''' <summary>
    ''' Critical y = A + Sy1·t·√(1/M + 1/ZTeiler + Xquer²/QX2) with the one-sided T, which it also
    ''' writes back to Get_Borders.T_Wert; returns −99 after an exception.
    ''' </summary>
    Private Function GetCriticalY_Value(M As Integer, Significance As Double) As Double
        Try
            Get_Borders.T_Wert = Get_T_Value((ZTeiler - 2), 1)
            ' Worked with the numbers used for the detection limits and A = 0.1: 0.1 + 0.5·2·√1.35
            ' ≈ 1.262.
            Dim W0 As Double = Get_Factors.A + Abweichungen.Sy1 * Get_Borders.T_Wert * Sqrt(1 / M + 1 / ZTeiler + Get_Sigmas.Xquer ^ 2 / Get_Sigmas.QX2)
            Return W0
        Catch ex As Exception
            WriteError("Function GetCriticalY_Value, Significance = " & Significance.ToString(CI), ex)
            Return -99.0R
        End Try
    End Function
    ''' <summary>
    ''' For each row whose x differs from the previous row's x, counts the other rows sharing that
    ''' x, scanning all rows whether used or not. Worked: x = 1, 1, 2, 3 gives 1; x = 1, 2, 1 gives
    ''' 2, since the second 1 is not next to the first. AlterWert starts at 0, so a first row with x
    ''' = 0 is skipped.
    ''' </summary>
    Private Function GetAdditionalFreiheitsgerade() As Integer
        Try
            Dim Wert1 As Double = 0.0R
            Dim AlterWert As Double = 0.0R
            Dim doppelt As Integer = 0
            For j As Integer = 0 To Werte.GetUpperBound(0)
                Wert1 = Werte(j)(0)
                For i As Integer = 0 To Werte.GetUpperBound(0)
                    If i <> j Then
                        ' A row whose x equals the previous row's x is skipped, so a run of equal
                        ' neighbours is counted only from its first row.
                        If Wert1 <> AlterWert Then
                            If Wert1 = Werte(i)(0) Then
                                doppelt += 1
                            End If
                        End If
                    End If
                Next i
                AlterWert = Wert1
            Next
            GetAdditionalFreiheitsgerade = doppelt
            Status = "OK"
        Catch ex As Exception
            WriteError("Function GetAdditionalFreiheitsgerade", ex)
            Status = "Err"
        End Try
        ' A count of 0 becomes 1, keeping the 1/z term finite in the limit formulas.
        If GetAdditionalFreiheitsgerade = 0 Then GetAdditionalFreiheitsgerade = 1
    End Function
    ''' <summary>
    ''' 2×2 determinant of [x1 x2; X3 X4] = x1·X4 − X3·x2, e.g. [1 2; 3 4] gives −2. Like the other
    ''' determinant functions it also sets Status to OK as a side effect.
    ''' </summary>
    Private Function DeterminanteC(x1 As Double, x2 As Double, X3 As Double, X4 As Double) As Double
        Dim a(2) As Double : DeterminanteC = 0.0R
        Try
            a(0) = -99.0R
            DeterminanteC = 0.0R
            a(1) = x1 * X4
            a(2) = X3 * x2
            a(0) = a(1) - a(2)
            Status = "OK"
        Catch ex As Exception
            WriteError("Function DeterminanteC", ex)
            Status = "Err"
        End Try
        DeterminanteC = a(0)
    End Function
    ''' <summary>
    ''' Rule of Sarrus for the 3×3 matrix given row by row (x1 x2 X3 / X4 X5 X6 / X7 X8 X9): three
    ''' diagonal products minus three anti-diagonal ones. The identity matrix gives 1 with every
    ''' other product 0.
    ''' </summary>
    Private Function Determinante(x1 As Double, x2 As Double, X3 As Double, X4 As Double, X5 As Double, X6 As Double, X7 As Double, X8 As Double, X9 As Double) As Double
        Dim a(6) As Double : Determinante = 0.0R
        Try
            a(0) = -99.0R
            Determinante = 0.0R
            a(1) = x1 * X5 * X9
            a(2) = X4 * X8 * X3
            a(3) = X7 * x2 * X6
            a(4) = X3 * X5 * X7
            a(5) = X6 * X8 * x1
            a(6) = X9 * x2 * X4
            a(0) = a(1) + a(2) + a(3) - a(4) - a(5) - a(6)
            Status = "OK"
        Catch ex As Exception
            WriteError("Function Determinante", ex)
            Status = "Err"
        End Try
        Determinante = a(0)
    End Function
    ''' <summary>
    ''' Laplace expansion along the fourth column with signs −, +, −, + for rows 1 to 4; each minor
    ''' drops that row and column 4 and is evaluated by Determinante. Worked: a diagonal 2, 3, 4, 5
    ''' leaves only a44·det = 5·24 = 120.
    ''' </summary>
    Private Function DeterminanteA(a11 As Double, a12 As Double, a13 As Double, a14 As Double,
                                    a21 As Double, a22 As Double, a23 As Double, a24 As Double,
                                    a31 As Double, a32 As Double, a33 As Double, a34 As Double,
                                    a41 As Double, a42 As Double, a43 As Double, a44 As Double) As Double
        Dim a(4) As Double : DeterminanteA = 0.0R
        Try
            a(0) = -99.0R
            DeterminanteA = 0.0R
            a(1) = a14 * -1 * Determinante(a21, a22, a23, a31, a32, a33, a41, a42, a43)
            a(2) = a24 * Determinante(a11, a12, a13, a31, a32, a33, a41, a42, a43)
            a(3) = a34 * -1 * Determinante(a11, a12, a13, a21, a22, a23, a41, a42, a43)
            a(4) = a44 * Determinante(a11, a12, a13, a21, a22, a23, a31, a32, a33)
            a(0) = a(1) + a(2) + a(3) + a(4)
            Status = "OK"
        Catch ex As Exception
            WriteError("Function DeterminanteA", ex)
            Status = "Err"
        End Try
        DeterminanteA = a(0)
    End Function
    ''' <summary>
    ''' Expansion along the fifth column with signs +, −, +, −, + and 4×4 minors from DeterminanteA,
    ''' so one call evaluates five 4×4 and twenty 3×3 determinants.
    ''' </summary>
    Private Function DeterminanteB(a11 As Double, a12 As Double, a13 As Double, a14 As Double, a15 As Double,
                                    a21 As Double, a22 As Double, a23 As Double, a24 As Double, a25 As Double,
                                    a31 As Double, a32 As Double, a33 As Double, a34 As Double, a35 As Double,
                                    a41 As Double, a42 As Double, a43 As Double, a44 As Double, a45 As Double,
                                    a51 As Double, a52 As Double, a53 As Double, a54 As Double, a55 As Double) As Double
        Dim a(5) As Double : DeterminanteB = 0.0R
        Try
            a(0) = -99.0R
            DeterminanteB = 0.0R
            a(1) = a15 * DeterminanteA(a21, a22, a23, a24, a31, a32, a33, a34, a41, a42, a43, a44, a51, a52, a53, a54)
            a(2) = a25 * -1 * DeterminanteA(a11, a12, a13, a14, a31, a32, a33, a34, a41, a42, a43, a44, a51, a52, a53, a54)
            a(3) = a35 * DeterminanteA(a11, a12, a13, a14, a21, a22, a23, a24, a41, a42, a43, a44, a51, a52, a53, a54)
            a(4) = a45 * -1 * DeterminanteA(a11, a12, a13, a14, a21, a22, a23, a24, a31, a32, a33, a34, a51, a52, a53, a54)
            a(5) = a55 * DeterminanteA(a11, a12, a13, a14, a21, a22, a23, a24, a31, a32, a33, a34, a41, a42, a43, a44)
            a(0) = a(1) + a(2) + a(3) + a(4) + a(5)
            Status = "OK"
        Catch ex As Exception
            WriteError("Function DeterminanteB", ex)
            Status = "Err"
        End Try
        DeterminanteB = a(0)
    End Function
    ''' <summary>
    ''' 36 rows of 3 threshold columns, filled afresh on each test run; the tests read row n − 4 for
    ''' upper bound n from 5 to 39 (6 to 40 rows) and column 0, 1 or 2 chosen by Significance.
    ''' </summary>
    Private Sub InitAusreißer()
        ReDim Ausr(35)
        For i As Integer = 0 To 35 : ReDim Ausr(i)(2) : Next
        Ausr.Initialize()
        Ausr(0)(0) = 1.602 : Ausr(0)(1) = 1.672 : Ausr(0)(2) = 1.749
        Ausr(1)(0) = 1.729 : Ausr(1)(1) = 1.822 : Ausr(1)(2) = 1.944
        Ausr(2)(0) = 1.828 : Ausr(2)(1) = 1.938 : Ausr(2)(2) = 2.097
        Ausr(3)(0) = 1.909 : Ausr(3)(1) = 2.032 : Ausr(3)(2) = 2.221
        Ausr(4)(0) = 1.977 : Ausr(4)(1) = 2.11 : Ausr(4)(2) = 2.323
        Ausr(5)(0) = 2.036 : Ausr(5)(1) = 2.176 : Ausr(5)(2) = 2.41
        Ausr(6)(0) = 2.088 : Ausr(6)(1) = 2.234 : Ausr(6)(2) = 2.485
        Ausr(7)(0) = 2.134 : Ausr(7)(1) = 2.285 : Ausr(7)(2) = 2.55
        Ausr(8)(0) = 2.175 : Ausr(8)(1) = 2.331 : Ausr(8)(2) = 2.607
        Ausr(9)(0) = 2.213 : Ausr(9)(1) = 2.371 : Ausr(9)(2) = 2.659
        Ausr(10)(0) = 2.247 : Ausr(10)(1) = 2.409 : Ausr(10)(2) = 2.705
        Ausr(11)(0) = 2.279 : Ausr(11)(1) = 2.443 : Ausr(11)(2) = 2.747
        Ausr(12)(0) = 2.309 : Ausr(12)(1) = 2.475 : Ausr(12)(2) = 2.785
        Ausr(13)(0) = 2.335 : Ausr(13)(1) = 2.504 : Ausr(13)(2) = 2.821
        Ausr(14)(0) = 2.361 : Ausr(14)(1) = 2.532 : Ausr(14)(2) = 2.854
        Ausr(15)(0) = 2.385 : Ausr(15)(1) = 2.557 : Ausr(15)(2) = 2.884
        Ausr(16)(0) = 2.408 : Ausr(16)(1) = 2.58 : Ausr(16)(2) = 2.912
        Ausr(17)(0) = 2.429 : Ausr(17)(1) = 2.603 : Ausr(17)(2) = 2.939
        Ausr(18)(0) = 2.448 : Ausr(18)(1) = 2.624 : Ausr(18)(2) = 2.963
        Ausr(19)(0) = 2.467 : Ausr(19)(1) = 2.644 : Ausr(19)(2) = 2.987
        Ausr(20)(0) = 2.486 : Ausr(20)(1) = 2.663 : Ausr(20)(2) = 3.009
        Ausr(21)(0) = 2.502 : Ausr(21)(1) = 2.681 : Ausr(21)(2) = 3.029 : Ausr(22)(0) = 2.519 : Ausr(22)(1) = 2.698 : Ausr(22)(2) = 3.049
        Ausr(23)(0) = 2.534 : Ausr(23)(1) = 2.714 : Ausr(23)(2) = 3.068
        Ausr(24)(0) = 2.549 : Ausr(24)(1) = 2.73 : Ausr(24)(2) = 3.085
        Ausr(25)(0) = 2.563 : Ausr(25)(1) = 2.745 : Ausr(25)(2) = 3.103
        Ausr(26)(0) = 2.577 : Ausr(26)(1) = 2.759 : Ausr(26)(2) = 3.119
        Ausr(27)(0) = 2.591 : Ausr(27)(1) = 2.773 : Ausr(27)(2) = 3.135
        Ausr(28)(0) = 2.604 : Ausr(28)(1) = 2.786 : Ausr(28)(2) = 3.15
        Ausr(29)(0) = 2.616 : Ausr(29)(1) = 2.799 : Ausr(29)(2) = 3.164
        Ausr(30)(0) = 2.628 : Ausr(30)(1) = 2.811 : Ausr(30)(2) = 3.178
        Ausr(31)(0) = 2.639 : Ausr(31)(1) = 2.823 : Ausr(31)(2) = 3.191
        Ausr(32)(0) = 2.65 : Ausr(32)(1) = 2.835 : Ausr(32)(2) = 3.204
        Ausr(33)(0) = 2.661 : Ausr(33)(1) = 2.846 : Ausr(33)(2) = 3.216
        Ausr(34)(0) = 2.671 : Ausr(34)(1) = 2.857 : Ausr(34)(2) = 3.228
        Ausr(35)(0) = 2.682 : Ausr(35)(1) = 2.866 : Ausr(35)(2) = 3.24
    End Sub
    ''' <summary>
    ''' Outlier test for the straight line, run in the x direction: each used y is mapped back
    ''' through x̂ = (y − A)/B, the spread sa = √(Σ(x̂ − x)²/(ZTeiler − 1)) is formed, and a row is
    ''' flagged when |x̂ − x|/sa exceeds the threshold.
    ''' </summary>
    Private Sub Ausreißertest()
        Try
            ClearAusreißer()
            ' Only 6 to 40 rows are tested; outside that range Get_Outliers stays all False. The
            ' zero-B exit avoids dividing by the slope below.
            If Werte.GetUpperBound(0) > 39 OrElse Werte.GetUpperBound(0) < 5 Then Exit Sub
            If Get_Factors.B = 0 Then Exit Sub
            ' Ausreisser überprüfen
            InitAusreißer()
            Dim n As Integer = Werte.GetUpperBound(0)
            Dim Index As Integer = 0
            ' Column 1 for exactly 0.05, column 2 for anything below 0.05, column 0 otherwise,
            ' e.g. for 0.1.
            If Significance = 0.05 Then Index = 1
            If Significance < 0.05 Then Index = 2
            Dim x As Double = 0.0R
            Dim test As Double = 0.0R
            ' Worked: 10 rows give n = 9 and row 5; at 0.05 the threshold is 2.176.
            test = Ausr(n - 4)(Index)
            Dim sa As Double = 0.0R
            For i As Integer = 0 To n
                If UsedY(i) Then
                    ' The back-predicted x for this y; its distance from the measured x is the
                    ' residual squared below.
                    x = (Werte(i)(1) - Get_Factors.A) / Get_Factors.B
                    x = CDbl((x - Werte(i)(0)) ^ 2)
                    sa += x
                End If
            Next
            ' Divides by ZTeiler − 1, so with forced zero the extra count enters the spread as
            ' well.
            sa /= (ZTeiler - 1)
            sa = Sqrt(sa)
            x = 0.0R
            ' A zero spread means every back-predicted x matches; no row is flagged.
            If sa <> 0 Then
                For i As Integer = 0 To n
                    If UsedY(i) Then
                        x = CDbl((Werte(i)(1) - Get_Factors.A) / Get_Factors.B)
                        x = Abs(x - Werte(i)(0))
                        x /= sa
                        If x > test Then Get_Outliers(i) = True
                    End If
                Next
            End If
        Catch ex As Exception
            WriteError("Sub Ausreißertest", ex)
        End Try
    End Sub
    ''' <summary>
    ''' Same scheme as the line test but with residuals ŷ − y from the quadratic; no zero-B guard is
    ''' needed since nothing divides by B.
    ''' </summary>
    Private Sub Ausreißertest2()
        Try
            ClearAusreißer()
            If Werte.GetUpperBound(0) > 39 OrElse Werte.GetUpperBound(0) < 5 Then Exit Sub
            ' Ausreisser überprüfen
            InitAusreißer()
            Dim n As Integer = Werte.GetUpperBound(0)
            Dim Index As Integer = 0
            If Significance = 0.05 Then Index = 1
            If Significance < 0.05 Then Index = 2
            Dim x As Double = 0.0R
            Dim test As Double = 0.0R
            test = Ausr(n - 4)(Index)
            Dim sa As Double = 0.0R
            For i As Integer = 0 To n
                If UsedY(i) Then
                    ' ŷ = C·x² + B·x + A; the squared residuals build sa with divisor ZTeiler − 1.
                    x = CDbl((Werte(i)(0) ^ 2 * Get_Factors.C) + (Werte(i)(0) * Get_Factors.B) + Get_Factors.A)
                    x = CDbl((x - Werte(i)(1)) ^ 2)
                    sa += x
                End If
            Next
            sa /= (ZTeiler - 1)
            sa = Sqrt(sa)
            x = 0.0R
            For i As Integer = 0 To n
                If UsedY(i) Then
                    x = CDbl((Werte(i)(0) ^ 2 * Get_Factors.C) + (Werte(i)(0) * Get_Factors.B) + Get_Factors.A)
                    x = Abs(x - Werte(i)(1))
                    x /= sa
                    If x > test Then Get_Outliers(i) = True
                End If
            Next
        Catch ex As Exception
            WriteError("Sub Ausreißertest2", ex)
        End Try
    End Sub
    ''' <summary>
    ''' Same scheme with residuals ŷ − y from the cubic polynomial, using the row range and
    ''' threshold column of the other tests.
    ''' </summary>
    Private Sub Ausreißertest3()
        Try
            ClearAusreißer()
            If Werte.GetUpperBound(0) > 39 OrElse Werte.GetUpperBound(0) < 5 Then Exit Sub
            ' Ausreisser überprüfen
            InitAusreißer()
            Dim n As Integer = Werte.GetUpperBound(0)
            Dim Index As Integer = 0
            If Significance = 0.05 Then Index = 1
            If Significance < 0.05 Then Index = 2
            Dim x As Double = 0.0R
            Dim test As Double = 0.0R
            test = Ausr(n - 4)(Index)
            Dim sa As Double = 0.0R
            For i As Integer = 0 To n
                If UsedY(i) Then
                    ' ŷ = D·x³ + C·x² + B·x + A for this row.
                    x = CDbl((Werte(i)(0) ^ 3 * Get_Factors.D) + (Werte(i)(0) ^ 2 * Get_Factors.C) + (Werte(i)(0) * Get_Factors.B) + Get_Factors.A)
                    x = CDbl((x - Werte(i)(1)) ^ 2)
                    sa += x
                End If
            Next
            sa /= (ZTeiler - 1)
            sa = Sqrt(sa)
            x = 0.0R
            For i As Integer = 0 To n
                If UsedY(i) Then
                    x = CDbl((Werte(i)(0) ^ 3 * Get_Factors.D) + (Werte(i)(0) ^ 2 * Get_Factors.C) + (Werte(i)(0) * Get_Factors.B) + Get_Factors.A)
                    x = Abs(x - Werte(i)(1))
                    x /= sa
                    If x > test Then Get_Outliers(i) = True
                End If
            Next
        Catch ex As Exception
            WriteError("Sub Ausreißertest3", ex)
        End Try
    End Sub
    ''' <summary>
    ''' Same scheme with residuals ŷ − y from the fourth-degree polynomial.
    ''' </summary>
    Private Sub Ausreißertest4()
        Try
            ClearAusreißer()
            If Werte.GetUpperBound(0) > 39 OrElse Werte.GetUpperBound(0) < 5 Then Exit Sub
            ' Ausreisser überprüfen
            InitAusreißer()
            Dim n As Integer = Werte.GetUpperBound(0)
            Dim Index As Integer = 0
            If Significance = 0.05 Then Index = 1
            If Significance < 0.05 Then Index = 2
            Dim x As Double = 0.0R
            Dim test As Double = 0.0R
            test = Ausr(n - 4)(Index)
            Dim sa As Double = 0.0R
            For i As Integer = 0 To n
                If UsedY(i) Then
                    ' ŷ = E·x⁴ + D·x³ + C·x² + B·x + A for this row.
                    x = CDbl((Werte(i)(0) ^ 4 * Get_Factors.E) + (Werte(i)(0) ^ 3 * Get_Factors.D) + (Werte(i)(0) ^ 2 * Get_Factors.C) + (Werte(i)(0) * Get_Factors.B) + Get_Factors.A)
                    x = CDbl((x - Werte(i)(1)) ^ 2)
                    sa += x
                End If
            Next
            sa /= (ZTeiler - 1)
            sa = Sqrt(sa)
            x = 0.0R
            For i As Integer = 0 To n
                If UsedY(i) Then
                    x = CDbl((Werte(i)(0) ^ 4 * Get_Factors.E) + (Werte(i)(0) ^ 3 * Get_Factors.D) + (Werte(i)(0) ^ 2 * Get_Factors.C) + (Werte(i)(0) * Get_Factors.B) + Get_Factors.A)
                    x = Abs(x - Werte(i)(1))
                    x /= sa
                    If x > test Then Get_Outliers(i) = True
                End If
            Next
        Catch ex As Exception
            WriteError("Sub Ausreißertest4", ex)
        End Try
    End Sub
    ''' <summary>
    ''' Resizes Get_Outliers to UsedY's length with all False, so every test starts from a clean
    ''' mask even when it exits early on the row-count check.
    ''' </summary>
    Private Sub ClearAusreißer()
        Try
            ReDim Get_Outliers(UsedY.GetUpperBound(0))
            Get_Outliers.Initialize()
            For idx As Integer = 0 To Get_Outliers.GetUpperBound(0)
                Get_Outliers(idx) = False
            Next
        Catch ex As Exception
            WriteError("Sub ClearAusreißer", ex)
        End Try
    End Sub
#End Region

#Region "Types"
    ''' <summary>
    ''' Values match Grad and the valid range 1 to 4 of the Regression property; Korrelation is
    ''' indexed by value − 1.
    ''' </summary>
    Friend Enum RegressionTyp
        Linear = 1
        Quadratic = 2
        Cubic = 3
        Grade4 = 4
    End Enum
#End Region

End Class
