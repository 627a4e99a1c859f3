Imports System.Globalization

''' <summary>
''' Helpers shared by the screens and the meter code: value checks, unit conversions, dates and
''' the serial port lists.
''' </summary>
Module PublicFunction
    Public Enum ReadWriteTargetRange
        pass
        fail
        NoSupport
    End Enum

    Private Const CmPerInch As Double = 2.54
    Private Const KgPerPound As Double = 0.45359237
    Friend Const MgdlPerMmol As Double = 18

    ''' <summary>
    ''' The Meter table: each model's MeterID and its Spec limits.
    ''' </summary>
    Friend ReadOnly Property dt_AllMeter As DataTable
        Get
            Return getDataTable("SELECT * FROM Meter ORDER BY MeterID")
        End Get
    End Property

    ''' <summary>
    ''' The one rule by which typed values are read as numbers.
    ''' </summary>
    Private Function TryParseValue(ByVal s As String, ByRef d As Double) As Boolean
        Return Double.TryParse(s, NumberStyles.Float, CultureInfo.CurrentCulture, d)
    End Function

    Friend Function IsNumeric(ByVal s As String) As Boolean
        Dim d As Double
        Return TryParseValue(s, d)
    End Function

    ''' <summary>
    ''' True where s is a number; isInt tells whether it is a whole number.
    ''' </summary>
    Friend Function IsInteger(ByVal s As String, ByRef isInt As Boolean) As Boolean
        Dim d As Double
        isInt = False
        If Not TryParseValue(s, d) Then Return False
        isInt = (d = Math.Truncate(d))
        Return True
    End Function

    ''' <summary>
    ''' Rounds to one decimal, halves away from zero.
    ''' </summary>
    Friend Function Round4To5(ByVal value As Double) As Double
        Return Math.Round(value, 1, MidpointRounding.AwayFromZero)
    End Function

    Friend Function CheckValueRange(ByVal s As String, ByVal min As Double, ByVal max As Double) As Boolean
        Dim d As Double
        If Not TryParseValue(s, d) Then Return False
        Return d >= min AndAlso d <= max
    End Function

    ''' <summary>
    ''' Checks a glucose value against min to max mg/dL, in the unit it is shown in; sMax gets the
    ''' maximum as shown.
    ''' </summary>
    Friend Function CheckTypeAndRange(ByVal setNo As Integer, ByVal s As String, ByVal min As Double, ByVal max As Double, ByRef sMax As String) As Boolean
        If isBGmmol(setNo) Then
            min = Round4To5(min / MgdlPerMmol)
            max = Round4To5(max / MgdlPerMmol)
        End If
        sMax = max.ToString()
        Return CheckValueRange(s, min, max)
    End Function

    ''' <summary>
    ''' True where the setting's unit is shown with a decimal.
    ''' </summary>
    Friend Function checkUnit_Decimal(ByVal s As String, ByVal setNo As Integer) As Boolean
        Select Case getUserSetting_Unit_Name(setNo)
            Case "mmol/L", "g/dL", "°C"
                Return True
        End Select
        Return False
    End Function

    Friend Function getUserSetting_Unit_Name(ByVal setNo As Integer) As String
        If setNo >= MeasureType.Glucose_Gen AndAlso setNo <= MeasureType.HCT_PC Then setNo = (setNo - MeasureType.Glucose_Gen) \ 3
        Select Case setNo
            Case MeasureType.Glucose
                Return If(My.Settings.SBGUnit = 2, "mmol/L", "mg/dL")
            Case MeasureType.Ketone, MeasureType.Lactate
                Return "mmol/L"
            Case MeasureType.CHOL, MeasureType.UA
                Return "mg/dL"
            Case MeasureType.Hb
                Return "g/dL"
            Case MeasureType.HCT
                Return "%"
            Case MeasureType.SYS, MeasureType.DIA
                Return "mmHg"
            Case MeasureType.Pulse
                Return "bpm"
            Case MeasureType.Temperature
                Return "°C"
        End Select
        Return ""
    End Function

    ''' <summary>
    ''' True for a glucose setting (0, 15, 16, 17) shown in mmol/L.
    ''' </summary>
    Friend Function isBGmmol(ByVal setNo As Integer) As Boolean
        Return My.Settings.SBGUnit = 2 AndAlso (setNo = MeasureType.Glucose OrElse (setNo >= MeasureType.Glucose_Gen AndAlso setNo <= MeasureType.Glucose_PC))
    End Function

    ''' <summary>
    ''' Turns a shown value back into the stored unit (mmol/L glucose into mg/dL).
    ''' </summary>
    Friend Function ValueChangeByUnit(ByVal setNo As Integer, ByVal s As String) As String
        If isBGmmol(setNo) Then Return Math.Round(Convert.ToDouble(s) * MgdlPerMmol, MidpointRounding.AwayFromZero).ToString()
        Return s
    End Function

    Friend Function string2DateTime_Date(ByVal s As String) As DateTime
        Return DateTime.ParseExact(s, MainForm.sDateFormat, CultureInfo.InvariantCulture)
    End Function

    Friend Function DateTime2String_Date(ByVal d As DateTime) As String
        Return d.ToString(MainForm.sDateFormat, CultureInfo.InvariantCulture)
    End Function

    ' Heights are stored in cm and weights in kg.
    Private Function TotalInch(ByVal cm As Double) As Double
        Return Round4To5(cm / CmPerInch)
    End Function

    Friend Function chFormValue_Height_Feet(ByVal cm As Double) As Double
        Return Math.Floor(TotalInch(cm) / 12)
    End Function

    Friend Function chFormValue_Height_Inch(ByVal cm As Double) As Double
        Return TotalInch(cm) - chFormValue_Height_Feet(cm) * 12
    End Function

    ''' <summary>
    ''' The height to store: the value itself in cm mode, else feet and inches in cm.
    ''' </summary>
    Friend Function chDBValue_Height(ByVal height As Double, ByVal inch As Double) As Double
        If My.Settings.SHeightUnit = 512 Then Return height
        Return (height * 12 + inch) * CmPerInch
    End Function

    Friend Function chFormValue_Weight(ByVal kg As Double) As Double
        Return kg / KgPerPound
    End Function

    ''' <summary>
    ''' The weight to store: the value itself in kg mode, else pounds in kg.
    ''' </summary>
    Friend Function chDBValue_Weight(ByVal weight As Double) As Double
        If My.Settings.SWeightUnit = 2048 Then Return weight
        Return weight * KgPerPound
    End Function

    ''' <summary>
    ''' The serial ports a meter cable may be on.
    ''' </summary>
    Friend Function getTeldalor_COM_Port_List() As List(Of String)
        Return New List(Of String)(System.IO.Ports.SerialPort.GetPortNames())
    End Function

    ''' <summary>
    ''' The serial ports a Bluetooth meter may be on: this system names them as other serial ports.
    ''' </summary>
    Friend Function getBluetooth_COM_Port_List() As List(Of String)
        Return getTeldalor_COM_Port_List()
    End Function
End Module
