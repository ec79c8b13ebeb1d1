' Five holder classes each group a fixed set of Double properties that start at 0.0 and are reset
' to 0.0 when the instance is disposed. Each class repeats the same lifecycle: the parameterless
' Dispose calls Dispose(True), which runs CleanUp, and CleanUp marks the instance disposed before
' zeroing its values. Is_Disposed is the only state these methods share. Every one of the three
' methods returns early once the flag is set, so only the first Dispose or CleanUp call zeroes
' anything. Callers read and write the values directly, and nothing here computes them.
Option Strict On

<CLSCompliant(True)> Friend Class clsDataAbweichungen
    Implements IMN_DataClass

    ''' <summary>
    ''' Is_Disposed is a writable Friend property, so code in the same assembly that sets it back to
    ''' False lets a later Dispose or CleanUp zero the values again.
    ''' </summary>
    Friend Property Is_Disposed As Boolean

    Friend Property VerfStAbw As Double ' VerfStAbw 
    Friend Property VerfVarKoeff As Double ' VerfVarKoeff 
    Friend Property Sx1 As Double ' Sx1 
    Friend Property Sy1 As Double ' Sy1 
    Friend Property SF0a As Double ' SF0a 
    Friend Property SF1a As Double ' SF1a 
    Friend Property SF0b As Double ' SF0b 
    Friend Property SF1b As Double ' SF1b 

#Region "IDisposing Support"
    ''' <summary>
    ''' With disposing False nothing happens: CleanUp does not run and the flag is not changed. With
    ''' True, CleanUp both zeroes the values and sets the flag, so the assignment after it leaves
    ''' the flag True.
    ''' </summary>
    Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
        If Is_Disposed Then Return
        If disposing Then
            CleanUp()
            Is_Disposed = True
        End If
    End Sub
    Friend Overloads Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        ' GC.SuppressFinalize tells the runtime to skip any finalizer for this instance, because
        ' cleanup has already run.
        GC.SuppressFinalize(Me)
    End Sub

#End Region

#Region "IMN_DataClass Members"
    ''' <summary>
    ''' The method is Private but implements IMN_DataClass.CleanUp, so outside code can reach it
    ''' only through an IMN_DataClass reference. Calling it that way zeroes the values just as
    ''' Dispose does, and a Dispose after it returns at once.
    ''' </summary>
    Private Sub CleanUp() Implements IMN_DataClass.CleanUp
        If Is_Disposed Then Return
        ' The flag is set before the values are zeroed, and together with the guard above this
        ' makes any repeat call return without touching the values.
        Is_Disposed = True
        VerfStAbw = 0.0# ' VerfStAbw
        VerfVarKoeff = 0.0# ' VerfVarKoeff
        Sx1 = 0.0# ' Sx1
        Sy1 = 0.0# ' Sy1
        SF0a = 0.0# ' SF0a
        SF1a = 0.0# ' SF1a
        SF0b = 0.0# ' SF0b
        SF1b = 0.0# ' SF1b
    End Sub

#End Region


    ''' <summary>
    ''' The explicit zeros equal Double's default, so a new instance reads 0.0 for every property
    ''' until it is assigned.
    ''' </summary>
    Friend Sub New()
        Is_Disposed = False
        VerfStAbw = 0.0# ' VerfStAbw
        VerfVarKoeff = 0.0# ' VerfVarKoeff
        Sx1 = 0.0# ' Sx1
        Sy1 = 0.0# ' Sy1
        SF0a = 0.0# ' SF0a
        SF1a = 0.0# ' SF1a
        SF0b = 0.0# ' SF0b
        SF1b = 0.0# ' SF1b

        Is_Disposed = False

    End Sub

End Class
''' <summary>
''' Uses the same lifecycle as clsDataAbweichungen, with eleven Double values instead of eight.
''' </summary>
<CLSCompliant(True)> Friend Class clsDataSigmas
    Implements IMN_DataClass

    Friend Property Is_Disposed As Boolean

    Friend Property Xquer As Double ' Xquer 
    Friend Property Yquer As Double ' Yquer 
    Friend Property SigmaXY As Double ' SigmaXY 
    Friend Property SigmaX As Double ' SigmaX 
    Friend Property SigmaY As Double ' SigmaY 
    Friend Property QXY As Double ' QXY 
    Friend Property QX4 As Double ' QX4 
    Friend Property QX3 As Double ' QX3 
    Friend Property QX2 As Double ' QX2 
    Friend Property QY2 As Double ' QY2 
    Friend Property Varianz As Double ' Varianz 

#Region "IDisposing Support"
    Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
        If Is_Disposed Then Return
        If disposing Then
            CleanUp()
            Is_Disposed = True
        End If
    End Sub
    Friend Overloads Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

#End Region

#Region "IMN_DataClass Members"
    ''' <summary>
    ''' A second call returns at the guard, so values assigned after disposal are not zeroed again
    ''' while Is_Disposed stays True.
    ''' </summary>
    Private Sub CleanUp() Implements IMN_DataClass.CleanUp
        If Is_Disposed Then Return
        Is_Disposed = True
        Xquer = 0.0# ' Xquer
        Yquer = 0.0# ' Yquer
        SigmaXY = 0.0# ' SigmaXY
        SigmaX = 0.0# ' SigmaX
        SigmaY = 0.0# ' SigmaY
        QXY = 0.0# ' QXY
        QX4 = 0.0# ' QX4
        QX3 = 0.0# ' QX3
        QX2 = 0.0# ' QX2
        QY2 = 0.0# ' QY2
        Varianz = 0.0# ' Varianz
    End Sub

#End Region


    Friend Sub New()
        Is_Disposed = False
        Xquer = 0.0# ' Xquer
        Yquer = 0.0# ' Yquer
        SigmaXY = 0.0# ' SigmaXY
        SigmaX = 0.0# ' SigmaX
        SigmaY = 0.0# ' SigmaY
        QXY = 0.0# ' QXY
        QX4 = 0.0# ' QX4
        QX3 = 0.0# ' QX3
        QX2 = 0.0# ' QX2
        QY2 = 0.0# ' QY2
        Varianz = 0.0# ' Varianz

        Is_Disposed = False

    End Sub

End Class

''' <summary>
''' Uses the same lifecycle with five Double values. The Friend setters still accept writes after
''' disposal, because no setter checks Is_Disposed.
''' </summary>
<CLSCompliant(True)> Friend Class clsDataGrenzen
    Implements IMN_DataClass

    Friend Property Is_Disposed As Boolean

    Friend Property Bestimmungsgrenze As Double ' Bestimmungsgrenze 
    Friend Property Nachweisgrenze As Double ' Nachweisgrenze 
    Friend Property Erfassungsgrenze As Double ' Erfassungsgrenze 
    Friend Property KritischerY_Wert As Double ' KritischerY-Wert 
    Friend Property T_Wert As Double ' T-Wert

#Region "IDisposing Support"
    Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
        If Is_Disposed Then Return
        If disposing Then
            CleanUp()
            Is_Disposed = True
        End If
    End Sub
    Friend Overloads Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

#End Region

#Region "IMN_DataClass Members"
    ''' <summary>
    ''' Only this method and the Dispose path change Is_Disposed inside the class, and both leave it
    ''' True.
    ''' </summary>
    Private Sub CleanUp() Implements IMN_DataClass.CleanUp
        If Is_Disposed Then Return
        Is_Disposed = True
        Bestimmungsgrenze = 0.0# ' Bestimmungsgrenze
        Nachweisgrenze = 0.0# ' Nachweisgrenze
        Erfassungsgrenze = 0.0# ' Erfassungsgrenze
        KritischerY_Wert = 0.0# ' KritischerY-Wert
        T_Wert = 0.0# ' T-Wert
    End Sub

#End Region


    Friend Sub New()
        Is_Disposed = False
        Bestimmungsgrenze = 0.0# ' Bestimmungsgrenze
        Nachweisgrenze = 0.0# ' Nachweisgrenze
        Erfassungsgrenze = 0.0# ' Erfassungsgrenze
        KritischerY_Wert = 0.0# ' KritischerY-Wert
        T_Wert = 0.0# ' T-Wert

        Is_Disposed = False

    End Sub

End Class

''' <summary>
''' Holds fifteen Double values in three groups of eight, two and five properties. They follow the
''' same zero-on-create and zero-on-dispose lifecycle.
''' </summary>
<CLSCompliant(True)> Friend Class clsDataSummen
    Implements IMN_DataClass

    Friend Property Is_Disposed As Boolean

    Friend Property XX As Double
    Friend Property XX2 As Double
    Friend Property XX3 As Double
    Friend Property XX4 As Double
    Friend Property XX5 As Double
    Friend Property XX6 As Double
    Friend Property XX7 As Double
    Friend Property XX8 As Double

    Friend Property YY As Double
    Friend Property YY2 As Double

    Friend Property XY As Double
    Friend Property XY2 As Double
    Friend Property XY3 As Double
    Friend Property XY4 As Double
    Friend Property XY5 As Double

#Region "IDisposing Support"
    Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
        If Is_Disposed Then Return
        If disposing Then
            CleanUp()
            Is_Disposed = True
        End If
    End Sub
    Friend Overloads Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

#End Region

#Region "IMN_DataClass Members"
    ''' <summary>
    ''' After this runs, every value reads 0.0, exactly as in a freshly constructed instance, so
    ''' only Is_Disposed tells a disposed instance apart from a new one.
    ''' </summary>
    Private Sub CleanUp() Implements IMN_DataClass.CleanUp
        If Is_Disposed Then Return
        Is_Disposed = True

        XX = 0.0#
        XX2 = 0.0#
        XX3 = 0.0#
        XX4 = 0.0#
        XX5 = 0.0#
        XX6 = 0.0#
        XX7 = 0.0#
        XX8 = 0.0#

        YY = 0.0#
        YY2 = 0.0#

        XY = 0.0#
        XY2 = 0.0#
        XY3 = 0.0#
        XY4 = 0.0#
        XY5 = 0.0#
    End Sub

#End Region


    Friend Sub New()
        Is_Disposed = False
        XX = 0.0#
        XX2 = 0.0#
        XX3 = 0.0#
        XX4 = 0.0#
        XX5 = 0.0#
        XX6 = 0.0#
        XX7 = 0.0#
        XX8 = 0.0#

        YY = 0.0#
        YY2 = 0.0#

        XY = 0.0#
        XY2 = 0.0#
        XY3 = 0.0#
        XY4 = 0.0#
        XY5 = 0.0#

        Is_Disposed = False

    End Sub

End Class

''' <summary>
''' Holds five Double values, A through E, under the same lifecycle. A disposed instance keeps
''' reporting 0.0 for each of them rather than any value held before disposal.
''' </summary>
<CLSCompliant(True)> Friend Class clsDataRegFaktoren
    Implements IMN_DataClass

    Friend Property Is_Disposed As Boolean
    Friend Property A As Double
    Friend Property B As Double
    Friend Property C As Double
    Friend Property D As Double
    Friend Property E As Double

#Region "IDisposing Support"
    Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
        If Is_Disposed Then Return
        If disposing Then
            CleanUp()
            Is_Disposed = True
        End If
    End Sub
    Friend Overloads Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

#End Region

#Region "IMN_DataClass Members"
    ''' <summary>
    ''' Repeat calls return here without resetting anything, matching the other classes in this
    ''' file.
    ''' </summary>
    Private Sub CleanUp() Implements IMN_DataClass.CleanUp
        If Is_Disposed Then Return
        Is_Disposed = True
        A = 0.0#
        B = 0.0#
        C = 0.0#
        D = 0.0#
        E = 0.0#
    End Sub

#End Region


    ''' <summary>
    ''' Is_Disposed is assigned False both before and after the values are set, so the constructor
    ''' always yields an instance that Dispose will still clean up.
    ''' </summary>
    Friend Sub New()
        Is_Disposed = False
        A = 0.0#
        B = 0.0#
        C = 0.0#
        D = 0.0#
        E = 0.0#
        Is_Disposed = False

    End Sub

End Class
