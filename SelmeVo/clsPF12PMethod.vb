Imports System.Globalization.CultureInfo

''' <summary>
''' Holds the parameters of one measurement method. Its only behaviour is resetting the values in
''' CleanUp.
''' </summary>
Friend Class clsPF12PMethod
    Implements IMN_DataClass

#Region "Properties"

#Region "Interface member Properties"
    Friend Property Is_Disposed As Boolean
#End Region 'Interface member Properties
#Region "Internal properties"
    ' unique id of measurement
    Friend Property ID As Integer
    ' Messung Nummer
    Friend Property Nummer As Integer
    ' Filterselection bitweise 
    ' 0 = NC Water
    ' 1 = NC SDS
    ' 2 = Strong
    Friend Property Filter As Integer
    ' Logarithmus index into Unittable
    Friend Property UnitIndex As Integer
    ' Nachkommastellen beim merken von Messergebnissen
    Friend Property Stellen As Integer
    ' Variablen fuer die Berechnung aus der Parameterdatei
    Friend Property Xln As Single
    Friend Property X4 As Single
    Friend Property X3 As Single
    Friend Property X2 As Single
    Friend Property X1 As Single
    Friend Property X0 As Single
    Friend Property Max As Single
    Friend Property Min As Single

    ' Name der Methode
    Friend Property Name As String
    ' Wellenlaenge bei der gemessen werden soll
    Friend Property WL As String
    ' Ausgabeformat
    Friend Property Form As String
    Friend Property Created As String
    Friend Property CreatedBy As String

#End Region 'internal properties
#End Region 'Properties

#Region "Destructor C#"
    ''' <summary>
    ''' Only the disposing True path does work. The class has no finalizer that would call it with
    ''' False.
    ''' </summary>
    Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
        If (Not Me.Is_Disposed) Then
            If (disposing) Then
                Me.CleanUp()
                ' Alle Variablen, Objekt, Forms aus dem Speicher loeschen
                Me.Is_Disposed = True
            End If
        End If
    End Sub

    Friend Overloads Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region 'Destructor C#

#Region "Clean up afert work"
    ''' <summary>
    ''' This runs once. Afterwards Is_Disposed is True and later calls return at once.
    ''' </summary>
    Private Overloads Sub CleanUp() Implements IMN_DataClass.CleanUp
        If (Me.Is_Disposed = True) Then
            Return
        Else
            Me.Is_Disposed = True
        End If
        ' Integers are reset to 0, not to the -99 set in New. So -99 only marks an object that was
        ' never filled.
        Me.ID = 0
        Me.Nummer = 0
        Me.Filter = 0
        Me.UnitIndex = 0
        Me.Stellen = 0

        Me.Min = 0.0F
        Me.Max = 0.0F

        Me.X0 = 0.0F
        Me.X1 = 0.0F
        Me.X2 = 0.0F
        Me.X3 = 0.0F
        Me.X4 = 0.0F

        Me.Xln = 0.0F

        Me.Name = String.Empty
        Me.WL = String.Empty
        Me.Form = String.Empty
        Me.Created = String.Empty
        Me.CreatedBy = String.Empty

        ' Strings end as Nothing after CleanUp, while a new object holds String.Empty. Callers
        ' must handle both.
        Me.Name = Nothing
        Me.WL = Nothing
        Me.Form = Nothing
        Me.Created = Nothing
        Me.CreatedBy = Nothing
    End Sub
#End Region 'Clean up afert work

    ''' <summary>
    ''' Constructor
    ''' </summary>
    Friend Sub New()
        'Class initialize, werte und objekte vordefinieren, 
        'debugging hilfen aktivieren usw 
        Me.Is_Disposed = False

        ' -99 marks integer fields not yet loaded. Coefficients and limits start at 0.0F, so a
        ' zero value does not show whether they were loaded.
        Me.ID = -99
        Me.Nummer = -99
        Me.Filter = -99
        Me.UnitIndex = -99
        Me.Stellen = -99
        Me.Xln = 0.0F
        Me.X4 = 0.0F
        Me.X3 = 0.0F
        Me.X2 = 0.0F
        Me.X1 = 0.0F
        Me.X0 = 0.0F
        Me.Max = 0.0F
        Me.Min = 0.0F
        Me.Name = String.Empty
        Me.WL = String.Empty
        Me.Form = String.Empty
        Me.Created = String.Empty
        Me.CreatedBy = String.Empty
        Me.Is_Disposed = False
    End Sub
End Class
