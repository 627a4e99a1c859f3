' Connects the program to a meter over a HID cable, a wired serial port or a Bluetooth serial
' port. Once connected it downloads the stored records into a DataTable, clears memory, sets the
' clock, and reads or writes target ranges. Connect2Meter runs first and stores the link type, the
' model code and the port in fields. Every later operation calls ConnectMeter again from those
' fields, works on myMeter, and ends with disConnect. Serial ports are found by ConnectByRS232,
' which uses connectRS232 only to probe the baud rate and then builds the model-specific meter
' object on the port that answered. The three connection fields and the remembered baud rate are
' Shared, so they outlive a single instance and a single call.
Imports TeldaLor.PcLink
Imports TeldaLor.PcLink.Connection
Imports TeldaLor.PcLink.Meter
Imports TeldaLor.PcLink.Meter.Record
Imports System.Collections.Generic
Imports System.Text.RegularExpressions
Imports System.Threading

Public Class PCLinkLib_Connect
    ''' <summary>
    ''' This vendor/product pair is passed to every SiliconLabHIDConnection built here, whether
    ''' constructed directly or through ConnectionManager. On the HID path only model 4261 opens a
    ''' device with a different pair.
    ''' </summary>
    Private Const MeterVID As UInt16 = &H10C4
    Private Const MeterPID As UInt16 = &HEA80
    ''' <summary>
    ''' This second pair is used only for model code 4261. That model is opened through
    ''' ST_HIDConnection on both the HID path and the serial path.
    ''' </summary>
    Private Const MeterVID_ST As UInt16 = &H255A
    Private Const MeterPID_ST As UInt16 = &H4FFF
    ''' <summary>
    ''' Four-character model code taken from characters 2 to 5 of the ID passed to ConnectMeter, so
    ''' "XY4243" gives "4243". It selects the branch in both connect methods and is compared with
    ''' the project number the meter reports. If the passed ID is shorter than six characters, the
    ''' value from an earlier call is kept.
    ''' </summary>
    Private MeterID As String
    ''' <summary>
    ''' Port number or address used for reconnecting. Connect2Meter overwrites it with the
    ''' successful port, so later operations pass a plain port number back into ConnectMeter and go
    ''' straight to that port instead of scanning.
    ''' </summary>
    Private sMeterMAC_ComPort As String
    ''' <summary>
    ''' These connections are Shared across all instances. The instance that connected last owns the
    ''' live objects, and disConnect on any instance closes them.
    ''' </summary>
    Private Shared myConn As TeldaLor.PcLink.Connection.SiliconLabHIDConnection
    Private Shared myRSConn As TeldaLor.PcLink.Connection.RS232Connection
    Private Shared myRSConn_BT As TeldaLor.PcLink.Connection.RS232Connection_forBT
    ''' <summary>
    ''' Meter object for this instance, set by the connect methods. Every data operation uses it and
    ''' assumes a successful ConnectMeter has just run. disConnect closes it but does not set it
    ''' back to Nothing.
    ''' </summary>
    Private myMeter As TeldaLor.PcLink.Meter.AbstractMeter
    ''' <summary>
    ''' Retry count passed as the last constructor argument to meter classes built on serial links.
    ''' The HID path passes literal values in that position instead.
    ''' </summary>
    Private iretry As Integer = 3
    ''' <summary>
    ''' Remembered serial baud rate, Shared so the next connection starts at the rate that last
    ''' worked. Baud0 means the rate is not known yet and makes connectRS232 probe. A failed connect
    ''' at the remembered rate resets it to Baud0.
    ''' </summary>
    Private Shared connectBaudRateType As TeldaLor.PcLink.Connection.BaudRateType
    ''' <summary>
    ''' Link kind. cable covers both HID and wired serial. V2_3 selects the Bluetooth port list,
    ''' RS232Connection_forBT connections and the extra sleeps.
    ''' </summary>
    Private Enum Connectby
        cable
        V2_3
    End Enum
    Private bIsCable As Connectby
    ''' <summary>
    ''' Milliseconds to sleep after opening a Bluetooth serial connection, before it is used or
    ''' tested.
    ''' </summary>
    Private iV2_V3_delay As Integer = 500
    ''' <summary>
    ''' Records the link kind, connects, and on success stores Successful_Port for later reconnects.
    ''' On the HID cable path ConnectMeter never assigns Successful_Port, so the value the caller
    ''' passed in is what gets stored.
    ''' </summary>
    Friend Function Connect2Meter(ByVal sMAC As String, ByVal Meter_ID As String, ByVal IsCable As Boolean, ByRef Successful_Port As String) As Boolean
        bIsCable = Connectby.V2_3
        If IsCable = True Then bIsCable = Connectby.cable
        Dim bSuccess As Boolean = ConnectMeter(sMAC, Meter_ID, Successful_Port)
        If bSuccess = True Then sMeterMAC_ComPort = Successful_Port
        Return bSuccess
    End Function
    
    ''' <summary>
    ''' Routes by link kind. For a cable, HID is tried first; if it fails, the address string is
    ''' parsed as a serial port number, and 0 means scan every listed port. For Bluetooth, a value
    ''' is tried only if it is exactly twelve zeros or its length is not 12; any other 12-character
    ''' address returns False without touching hardware. A non-numeric string reaching Int32.Parse
    ''' raises FormatException to the caller, since nothing here catches it.
    ''' </summary>
    Private Function ConnectMeter(sMAC As String, Meter_ID As String, ByRef Successful_Port As String) As Boolean
        If bIsCable = Connectby.cable Then
            If Meter_ID.Length >= 6 Then MeterID = Meter_ID.Substring(2, 4)
            If ConnectByHID() = True Then
                Return True
            Else
                '1223 若 mac 為空值或null 改抓0
                If sMAC = String.Empty OrElse sMAC.Length >= 12 Then
                    ' In Visual Basic a Nothing string compares equal to String.Empty, so OrElse
                    ' never reaches Length for Nothing. A value of 12 or more characters is also
                    ' replaced with "0", which leads to a full scan of the cable port list.
                    sMAC = "0"
                End If
                Return ConnectByRS232(Int32.Parse(sMAC), Successful_Port)
            End If
        Else
            ' Stored before the attempt so the later reconnect calls have a value. Connect2Meter
            ' replaces it with the port that answered when the connection succeeds.
            sMeterMAC_ComPort = sMAC
            ' Twelve zeros parse to 0, which starts a scan of the Bluetooth port list. A short
            ' value such as "5" goes straight to COM5.
            If sMAC = "000000000000" OrElse sMAC.Length <> "000000000000".Length Then
                If Meter_ID.Length >= 6 Then MeterID = Meter_ID.Substring(2, 4)
                bIsCable = Connectby.V2_3
                Return ConnectByRS232(Int32.Parse(sMAC), Successful_Port)
            Else
                Return False
            End If
        End If
    End Function
    ''' <summary>
    ''' Opens the meter over HID with a recipe chosen by model code. Several recipes try one meter
    ''' class and baud rate, then fall back to another when Connect returns False or throws. Any
    ''' exception that escapes an inner handler lands in the outer Catch, which calls disConnect and
    ''' returns False. After the Select, meters of the generic classes must also report a project
    ''' number that matches MeterID.
    ''' </summary>
    Private Function ConnectByHID() As Boolean
        Dim bSuccess As Boolean = False
        Try
            Select Case MeterID
                ' Models 4243 and 4223 each get a single attempt with Td4243 at 9600. An exception
                ' from Connect goes straight to the outer Catch.
                Case "4243"
                    myConn = New SiliconLabHIDConnection(MeterVID, MeterPID, BaudRateType.Baud9600)
                    myMeter = New TeldaLor.PcLink.Meter.Td4243(myConn, 7, 50, 500, 3)
                    bSuccess = myMeter.Connect
                ' Three-step cascade. First, auto-detection at 9600 followed by a fixed probe
                ' command. If auto-detection itself failed, auto-detection at 19200. Last, Td4243
                ' at 9600 if nothing has worked.
                Case "4231"
                    Dim bPTS_Meter As Boolean = False
                    myConn = ConnectionManager.CreateSiliconLabHIDConnection(MeterVID, MeterPID, BaudRateType.Baud9600)
                    Try
                        myMeter = MeterManager.GetConnectedMeter(myConn)
                        bPTS_Meter = True
                    Catch
                        bSuccess = False
                        myConn.DisconnectMeter()
                    End Try 'TD-PTS (device 4231)
                    If bPTS_Meter Then
                        Try
                            ' The fixed command is only a probe. Success means SendAndReceive
                            ' returned without an exception; the reply is not examined.
                            Dim command() As Byte = {&H51, &H24, 0, 0, 0, 0, &HA3}
                            myConn.SendAndReceive(command, 8)
                            bSuccess = True
                        Catch
                            bSuccess = False
                            myConn.DisconnectMeter()
                        End Try
                    End If
                    ' Runs only when auto-detection at 9600 threw. If auto-detection worked but
                    ' the probe command failed, bPTS_Meter is True, this step is skipped, and
                    ' control goes directly to the Td4243 fallback.
                    If bSuccess = False AndAlso bPTS_Meter = False Then
                        myConn = ConnectionManager.CreateSiliconLabHIDConnection(MeterVID, MeterPID, BaudRateType.Baud19200)
                        Try
                            myMeter = TeldaLor.PcLink.Meter.MeterManager.GetConnectedMeter(myConn)
                            bSuccess = True
                        Catch
                            bSuccess = False
                            myConn.DisconnectMeter()
                        End Try
                    End If
                    ' Last resort for this model. It runs after either earlier step failed and
                    ' reports whatever Td4243.Connect returns.
                    If bSuccess = False Then
                        myConn = New SiliconLabHIDConnection(MeterVID, MeterPID, BaudRateType.Baud9600)
                        Try
                            myMeter = New TeldaLor.PcLink.Meter.Td4243(myConn, 7, 50, 500, 3)
                            bSuccess = myMeter.Connect
                        Catch
                            bSuccess = False
                            myConn.DisconnectMeter()
                        End Try
                    End If
                Case "4223"
                    myConn = New SiliconLabHIDConnection(MeterVID, MeterPID, BaudRateType.Baud9600)
                    myMeter = New TeldaLor.PcLink.Meter.Td4243(myConn, 7, 50, 500, 3)
                    bSuccess = myMeter.Connect
                ' GenBgmMeter at 19200 comes first. If it returns False or throws, Td4222 at 9600
                ' is tried. That second attempt is reported as successful whenever Connect returns
                ' without throwing, whatever value it returns.
                Case "4225"
                    myConn = New SiliconLabHIDConnection(MeterVID, MeterPID, BaudRateType.Baud19200)
                    Try
                        myMeter = New TeldaLor.PcLink.Meter.GenBgmMeter(myConn)
                        bSuccess = myMeter.Connect
                    Catch
                        myMeter.Disconnect()
                        bSuccess = False
                    End Try
                    If bSuccess = False Then
                        myConn = New SiliconLabHIDConnection(MeterVID, MeterPID, BaudRateType.Baud9600)
                        ' The meter object is built outside the Try. A constructor exception
                        ' therefore skips the local handler and reaches the outer Catch.
                        myMeter = New TeldaLor.PcLink.Meter.Td4222(myConn, 1, 50, 1000, 1)
                        Try
                            bSuccess = myMeter.Connect
                            bSuccess = True
                        Catch
                            bSuccess = False
                            myConn.DisconnectMeter()
                        End Try
                    End If
                Case "4227"
                    myConn = New SiliconLabHIDConnection(MeterVID, MeterPID, BaudRateType.Baud9600)
                    myMeter = New TeldaLor.PcLink.Meter.Td4227(myConn, 7, 50, 500, 3)
                    bSuccess = myMeter.Connect
                ' On HID this code goes through the generic GenBgmMeter at 19200. The serial path
                ' uses Td4222 at 9600 for the same code.
                Case "4222"
                    myConn = ConnectionManager.CreateSiliconLabHIDConnection(MeterVID, MeterPID, BaudRateType.Baud19200)
                    myMeter = New TeldaLor.PcLink.Meter.GenBgmMeter(myConn, 1, 50, 500, 3)
                    bSuccess = myMeter.Connect
                Case "4209", "4207"
                    myConn = New SiliconLabHIDConnection(MeterVID, MeterPID, BaudRateType.Baud9600)
                    myMeter = New TeldaLor.PcLink.Meter.Td4222(myConn, 1, 50, 1000, 1)
                    bSuccess = myMeter.Connect
                ' These three models share one recipe: GenBgmMeter at 19200 with retry value 2 and
                ' no fallback.
                Case "4238", "4253", "4255"
                    myConn = New SiliconLabHIDConnection(MeterVID, MeterPID, BaudRateType.Baud19200)
                    myMeter = New TeldaLor.PcLink.Meter.GenBgmMeter(myConn, 1, 50, 500, 2)
                    bSuccess = myMeter.Connect
                ' The connection here is held only by the meter object, not by myConn. disConnect
                ' therefore reaches it only through myMeter.Disconnect.
                Case "4261"
                    Dim ST_Conn As TeldaLor.PcLink.Connection.ST_HIDConnection
                    ST_Conn = New ST_HIDConnection(MeterVID_ST, MeterPID_ST)
                    myMeter = New TeldaLor.PcLink.Meter.GenBgmMeter(ST_Conn, 1, 50, 500, 3)
                    bSuccess = myMeter.Connect
                ' Same meter class at both rates: 19200 first, then 9600 if Connect returned False
                ' or threw.
                Case "3213", "3215"
                    myConn = New SiliconLabHIDConnection(MeterVID, MeterPID, BaudRateType.Baud19200)
                    Try
                        myMeter = New TeldaLor.PcLink.Meter.Record.Td3213(myConn, 7, 50, 500, 3)
                        bSuccess = myMeter.Connect
                    Catch
                        bSuccess = False
                        myConn.DisconnectMeter()
                    End Try
                    If bSuccess = False Then
                        myConn = New SiliconLabHIDConnection(MeterVID, MeterPID, BaudRateType.Baud9600)
                        Try
                            myMeter = New TeldaLor.PcLink.Meter.Record.Td3213(myConn, 7, 50, 500, 3)
                            bSuccess = myMeter.Connect
                        Catch
                            bSuccess = False
                            myConn.DisconnectMeter()
                        End Try
                    End If
                Case "3128"
                    myConn = New SiliconLabHIDConnection(MeterVID, MeterPID, BaudRateType.Baud19200)
                    myMeter = New TeldaLor.PcLink.Meter.GenBpmMeter(myConn)
                    bSuccess = myMeter.Connect
                ' GenBpmMeter at 19200 comes first, with Td3018_527 at 9600 as the fallback. In
                ' the fallback, GetMemoryData(0, 0) acts as a probe. Success is forced to True
                ' once both calls return without throwing, whatever Connect returned.
                Case "3022", "3018", "3026" 'TD-3026, 3022, 3018
                    myConn = ConnectionManager.CreateSiliconLabHIDConnection(MeterVID, MeterPID, BaudRateType.Baud19200)
                    Try
                        myMeter = New TeldaLor.PcLink.Meter.GenBpmMeter(myConn)
                        bSuccess = myMeter.Connect
                    Catch
                        myMeter.Disconnect()
                        bSuccess = False
                    End Try
                    If bSuccess = False Then
                        myConn = New SiliconLabHIDConnection(MeterVID, MeterPID, BaudRateType.Baud9600)
                        myMeter = New TeldaLor.PcLink.Meter.Td3018_527(myConn, 10, 50, 500, 1)
                        Try
                            bSuccess = myMeter.Connect
                            myMeter.GetMemoryData(0, 0)
                            bSuccess = True
                        Catch
                            bSuccess = False
                            myConn.DisconnectMeter()
                        End Try
                    End If
                ' Unknown model codes rely on auto-detection at 19200. Success is declared as soon
                ' as the connection object exists; if detection throws, the outer Catch reports
                ' failure. The project-number check below still applies unless detection returns
                ' one of the three excluded classes.
                Case Else
                    myConn = ConnectionManager.CreateSiliconLabHIDConnection(MeterVID, MeterPID, BaudRateType.Baud19200)
                    If myConn IsNot Nothing Then
                        myMeter = TeldaLor.PcLink.Meter.MeterManager.GetConnectedMeter(myConn)
                        bSuccess = True
                    End If

            End Select
            '0615 2.4  add, 這邊修改一個方法 ，改成用給的project no 去比對型號是否一樣，
            '            一樣抓設定的 如果在hid方法 return false 就 跑下面
            If Not TypeOf myMeter Is TeldaLor.PcLink.Meter.Td3018_527 AndAlso Not TypeOf myMeter Is TeldaLor.PcLink.Meter.Td4222 AndAlso Not TypeOf myMeter Is TeldaLor.PcLink.Meter.Td4243 Then
                If bSuccess = True Then
                    Dim mInfo As MeterInfo = myMeter.GetMeterInfo
                    Dim sProject As String = ""
                    ' Examples: "AB4231CD" has six or more characters and yields "4231"; the
                    ' five-character "4231X" also yields "4231". A project number shorter than
                    ' four characters makes Substring throw, and the outer Catch then returns
                    ' False.
                    If mInfo.ProjectNo.Length >= 6 Then
                        '2015/5/5 有些機器型號為15位數字 之前舊幾台為16 前6位   拿最後4位比對產品型號
                        sProject = mInfo.ProjectNo.Substring(2, 4)
                    Else '其他用長度為5的狀況，前1位 拿後4位比對
                        sProject = mInfo.ProjectNo.Substring(0, 4)
                    End If

                    ' The comparison ignores case, so "4a01" and "4A01" match. On a mismatch the
                    ' link is closed at once, so a meter of another model is not left open behind
                    ' a False result.
                    If sProject.ToLower = MeterID.ToLower Then
                        bSuccess = True
                    Else
                        bSuccess = False
                        disConnect()
                    End If
                End If
            End If
        Catch
            bSuccess = False
            disConnect()
        End Try
        Return bSuccess
    End Function
    ''' <summary>
    ''' Serial path. A port number of 0 or below scans the listed ports; a positive number is used
    ''' directly. connectRS232 only tests the port and finds the baud rate, and it closes its
    ''' connection before returning. The Select below then opens a fresh connection of the
    ''' model-specific class on sPort. When no port answers, nothing further is attempted and False
    ''' is returned.
    ''' </summary>
    Private Function ConnectByRS232(ComPort As Int32, ByRef Successful_Port As String) As Boolean
        Dim bSuccess As Boolean = False
        Dim iPort As Integer = 0
        ' In scan mode this initial "COM0" is replaced inside the loops. It keeps the name of the
        ' port that answered, because each loop exits right after that port succeeds.
        Dim sPort As String = "COM" & ComPort
        If ComPort <= 0 Then
            Dim LPSS As List(Of String)
            If bIsCable = Connectby.cable Then
                ' Cable links scan the list of this vendor's ports; Bluetooth links scan the list
                ' of Bluetooth serial ports. Both lists come from PublicFunction as display
                ' strings.
                LPSS = PublicFunction.getTeldalor_COM_Port_List()
            Else
                LPSS = PublicFunction.getBluetooth_COM_Port_List()
            End If
            Dim iCOM As New List(Of Int16)
            For Each f As String In LPSS
                ' All digits of an entry are joined into one number. "COM7" gives 7, while an
                ' entry such as "Port 2 (COM5)" gives 25, so entries must carry no digits besides
                ' the port number. When TryParse fails it leaves iPort at 0, and the entry is
                ' skipped.
                Dim iCode As String = Regex.Replace(f, "[^0-9]", "")
                Int32.TryParse(iCode, iPort)
                If iPort > 0 Then
                    iCOM.Add(iPort)
                End If
            Next
            ' Sorting makes the lowest port number go first. The list 12, 3, 7 is tried as COM3,
            ' COM7, COM12, and the first port that answers stops the scan.
            iCOM.Sort()
            If bIsCable = Connectby.cable Then
                For i As Int32 = 0 To iCOM.Count - 1
                    sPort = "COM" & iCOM(i)
                    If connectRS232(sPort, MeterID, Connectby.cable) Then
                        Successful_Port = iCOM(i).ToString
                        bSuccess = True
                        Exit For
                    End If
                Next
            Else
                For i As Int32 = 0 To iCOM.Count - 1
                    sPort = "COM" & iCOM(i)
                    If connectRS232(sPort, MeterID, Connectby.V2_3) Then
                        Successful_Port = iCOM(i).ToString
                        bSuccess = True
                        Exit For
                    End If
                Next
            End If
        Else
            ' For a fixed port, Successful_Port is set before the probe runs. It therefore holds
            ' the port number whether or not the meter answers.
            Successful_Port = ComPort.ToString
            bSuccess = connectRS232(sPort, MeterID, bIsCable)
        End If
        ' Only the model branches for 4243 and unknown codes use the baud rate learned by the
        ' probe. The other branches set fixed rates, so for them the probe only shows that
        ' something answers on the port.
        If bSuccess Then
            Try
                Select Case MeterID
                    Case "4243"
                        If bIsCable = Connectby.cable Then
                            myRSConn = New RS232Connection(sPort, connectBaudRateType)
                            myMeter = New TeldaLor.PcLink.Meter.Td4243(myRSConn, 7, 50, 500, iretry)
                        Else
                            myRSConn_BT = New RS232Connection_forBT(sPort, connectBaudRateType)
                            myMeter = New TeldaLor.PcLink.Meter.Td4243(myRSConn_BT, 7, 50, 500, iretry)
                        End If
                        bSuccess = myMeter.Connect
                    ' Same three-step cascade as on HID: auto-detection at 9600 plus the probe
                    ' command, auto-detection at 19200, then Td4243 at 9600. Each step uses the
                    ' wired or the Bluetooth connection class depending on bIsCable.
                    Case "4231"
                        Dim bPTS_Meter As Boolean = False
                        Try
                            If bIsCable = Connectby.cable Then
                                myRSConn = ConnectionManager.CreateRS232Connection(sPort, BaudRateType.Baud9600)
                                myMeter = MeterManager.GetConnectedMeter(myRSConn)
                            Else
                                myRSConn_BT = ConnectionManager.CreateBTRS232Connection(sPort, BaudRateType.Baud9600)
                                myMeter = MeterManager.GetConnectedMeter(myRSConn_BT)
                            End If
                            bPTS_Meter = True
                        Catch
                            bSuccess = False
                            If bIsCable = Connectby.cable Then
                                myRSConn.DisconnectMeter()
                            Else
                                myRSConn_BT.DisconnectMeter()
                            End If
                        End Try 'TD-PTS (device 4231)
                        ' The probe command is sent on the same connection class that
                        ' auto-detection just used. Any exception clears success and closes that
                        ' connection.
                        If bPTS_Meter Then
                            Try
                                Dim command() As Byte = {&H51, &H24, 0, 0, 0, 0, &HA3}
                                If bIsCable = Connectby.cable Then
                                    myRSConn.SendAndReceive(command, 8)
                                Else
                                    myRSConn_BT.SendAndReceive(command, 8)
                                End If
                                bSuccess = True
                            Catch
                                bSuccess = False
                                If bIsCable = Connectby.cable Then
                                    myRSConn.DisconnectMeter()
                                Else
                                    myRSConn_BT.DisconnectMeter()
                                End If
                            End Try
                        End If
                        ' Reached only when auto-detection at 9600 threw. A failed probe command
                        ' skips this step and falls through to the Td4243 attempt.
                        If bSuccess = False AndAlso bPTS_Meter = False Then
                            Try
                                If bIsCable = Connectby.cable Then
                                    myRSConn = ConnectionManager.CreateRS232Connection(sPort, BaudRateType.Baud19200)
                                    myMeter = MeterManager.GetConnectedMeter(myRSConn)
                                Else
                                    myRSConn_BT = ConnectionManager.CreateBTRS232Connection(sPort, BaudRateType.Baud19200)
                                    myMeter = MeterManager.GetConnectedMeter(myRSConn_BT)
                                End If
                                bSuccess = True
                            Catch
                                bSuccess = False
                                If bIsCable = Connectby.cable Then
                                    myRSConn.DisconnectMeter()
                                Else
                                    myRSConn_BT.DisconnectMeter()
                                End If
                            End Try
                        End If
                        If bSuccess = False Then
                            Try
                                If bIsCable = Connectby.cable Then
                                    myRSConn = New RS232Connection(sPort, BaudRateType.Baud9600)
                                    myMeter = New TeldaLor.PcLink.Meter.Td4243(myRSConn, 7, 50, 500, iretry)
                                Else
                                    myRSConn_BT = New RS232Connection_forBT(sPort, BaudRateType.Baud9600)
                                    myMeter = New TeldaLor.PcLink.Meter.Td4243(myRSConn_BT, 7, 50, 500, iretry)
                                End If
                                bSuccess = myMeter.Connect
                            Catch
                                bSuccess = False
                                If bIsCable = Connectby.cable Then
                                    myRSConn.DisconnectMeter()
                                Else
                                    myRSConn_BT.DisconnectMeter()
                                End If
                            End Try
                        End If
                    Case "4223"
                        If bIsCable = Connectby.cable Then
                            myRSConn = New RS232Connection(sPort, BaudRateType.Baud9600)
                            myMeter = New TeldaLor.PcLink.Meter.Td4243(myRSConn, 7, 50, 500, iretry)
                        Else
                            myRSConn_BT = New RS232Connection_forBT(sPort, BaudRateType.Baud9600)
                            myMeter = New TeldaLor.PcLink.Meter.Td4243(myRSConn_BT, 7, 50, 500, iretry)
                        End If
                        bSuccess = myMeter.Connect
                    ' GenBgmMeter at 19200 comes first. The Td4222 fallback at 9600 counts as
                    ' success whenever its Connect call does not throw.
                    Case "4225"
                        Try
                            If bIsCable = Connectby.cable Then
                                myRSConn = New RS232Connection(sPort, BaudRateType.Baud19200)
                                myMeter = New TeldaLor.PcLink.Meter.GenBgmMeter(myRSConn)
                            Else
                                myRSConn_BT = New RS232Connection_forBT(sPort, BaudRateType.Baud19200)
                                myMeter = New TeldaLor.PcLink.Meter.GenBgmMeter(myRSConn_BT)
                            End If
                            bSuccess = myMeter.Connect
                        Catch
                            myMeter.Disconnect()
                            bSuccess = False
                        End Try
                        If bSuccess = False Then
                            If bIsCable = Connectby.cable Then
                                myRSConn = New RS232Connection(sPort, BaudRateType.Baud9600)
                                myMeter = New TeldaLor.PcLink.Meter.Td4222(myRSConn, 1, 50, 1000, iretry)
                            Else
                                myRSConn_BT = New RS232Connection_forBT(sPort, BaudRateType.Baud9600)
                                myMeter = New TeldaLor.PcLink.Meter.Td4222(myRSConn_BT, 1, 50, 1000, iretry)
                            End If
                            Try
                                bSuccess = myMeter.Connect
                                bSuccess = True
                            Catch
                                bSuccess = False
                                If bIsCable = Connectby.cable Then
                                    myRSConn.DisconnectMeter()
                                Else
                                    myRSConn_BT.DisconnectMeter()
                                End If
                            End Try
                        End If
                    Case "4227"
                        If bIsCable = Connectby.cable Then
                            myRSConn = New RS232Connection(sPort, BaudRateType.Baud9600)
                            myMeter = New TeldaLor.PcLink.Meter.Td4227(myRSConn, 7, 50, 500, iretry)
                        Else
                            myRSConn_BT = New RS232Connection_forBT(sPort, BaudRateType.Baud9600)
                            myMeter = New TeldaLor.PcLink.Meter.Td4227(myRSConn_BT, 7, 50, 500, iretry)
                        End If
                        bSuccess = myMeter.Connect
                    ' All three codes use Td4222 at 9600 on serial links. On HID, 4222 is handled
                    ' by GenBgmMeter at 19200 instead.
                    Case "4222", "4209", "4207"
                        If bIsCable = Connectby.cable Then
                            myRSConn = New RS232Connection(sPort, BaudRateType.Baud9600)
                            myMeter = New TeldaLor.PcLink.Meter.Td4222(myRSConn, 1, 50, 1000, iretry)
                        Else
                            myRSConn_BT = New RS232Connection_forBT(sPort, BaudRateType.Baud9600)
                            myMeter = New TeldaLor.PcLink.Meter.Td4222(myRSConn_BT, 1, 50, 1000, iretry)
                        End If
                        bSuccess = myMeter.Connect
                    Case "4238", "4253", "4255"
                        If bIsCable = Connectby.cable Then
                            myRSConn = New RS232Connection(sPort, BaudRateType.Baud19200)
                            myMeter = New TeldaLor.PcLink.Meter.GenBgmMeter(myRSConn, 1, 50, 500, iretry)
                        Else
                            myRSConn_BT = New RS232Connection_forBT(sPort, BaudRateType.Baud19200)
                            myMeter = New TeldaLor.PcLink.Meter.GenBgmMeter(myRSConn_BT, 1, 50, 500, iretry)
                        End If
                        bSuccess = myMeter.Connect
                    ' This model is always opened over HID with its own vendor/product pair, even
                    ' on the serial path. sPort and the probed baud rate are ignored here.
                    Case "4261"
                        Dim ST_Conn As TeldaLor.PcLink.Connection.ST_HIDConnection
                        ST_Conn = New ST_HIDConnection(MeterVID_ST, MeterPID_ST)
                        myMeter = New TeldaLor.PcLink.Meter.GenBgmMeter(ST_Conn, 1, 50, 500, iretry)
                        bSuccess = myMeter.Connect
                    ' The same class is tried at 19200 and then at 9600. Each failed attempt
                    ' closes the connection class that matches bIsCable.
                    Case "3213", "3215"
                        Try
                            If bIsCable = Connectby.cable Then
                                myRSConn = New RS232Connection(sPort, BaudRateType.Baud19200)
                                myMeter = New TeldaLor.PcLink.Meter.Record.Td3213(myRSConn, 7, 50, 500, iretry)
                            Else
                                myRSConn_BT = New RS232Connection_forBT(sPort, BaudRateType.Baud19200)
                                myMeter = New TeldaLor.PcLink.Meter.Record.Td3213(myRSConn_BT, 7, 50, 500, iretry)
                            End If
                            bSuccess = myMeter.Connect
                        Catch
                            bSuccess = False
                            If bIsCable = Connectby.cable Then
                                myRSConn.DisconnectMeter()
                            Else
                                myRSConn_BT.DisconnectMeter()
                            End If
                        End Try
                        If bSuccess = False Then
                            Try
                                If bIsCable = Connectby.cable Then
                                    myRSConn = New RS232Connection(sPort, BaudRateType.Baud9600)
                                    myMeter = New TeldaLor.PcLink.Meter.Record.Td3213(myRSConn, 7, 50, 500, iretry)
                                Else
                                    myRSConn_BT = New RS232Connection_forBT(sPort, BaudRateType.Baud9600)
                                    myMeter = New TeldaLor.PcLink.Meter.Record.Td3213(myRSConn_BT, 7, 50, 500, iretry)
                                End If
                                bSuccess = myMeter.Connect
                            Catch
                                bSuccess = False
                                If bIsCable = Connectby.cable Then
                                    myRSConn.DisconnectMeter()
                                Else
                                    myRSConn_BT.DisconnectMeter()
                                End If
                            End Try
                        End If
                    Case "3128"
                        If bIsCable = Connectby.cable Then
                            myRSConn = New RS232Connection(sPort, BaudRateType.Baud19200)
                            myMeter = New TeldaLor.PcLink.Meter.GenBpmMeter(myRSConn)
                        Else
                            myRSConn_BT = New RS232Connection_forBT(sPort, BaudRateType.Baud19200)
                            myMeter = New TeldaLor.PcLink.Meter.GenBpmMeter(myRSConn_BT)
                        End If
                        bSuccess = myMeter.Connect
                    ' Unlike the HID path, the fallback here reports the value Connect returned.
                    ' GetMemoryData(0, 0) only has to return without throwing.
                    Case "3022", "3018", "3026"
                        Try
                            If bIsCable = Connectby.cable Then
                                myRSConn = ConnectionManager.CreateRS232Connection(sPort, BaudRateType.Baud19200)
                                myMeter = New TeldaLor.PcLink.Meter.GenBpmMeter(myRSConn)
                            Else
                                myRSConn_BT = ConnectionManager.CreateBTRS232Connection(sPort, BaudRateType.Baud19200)
                                myMeter = New TeldaLor.PcLink.Meter.GenBpmMeter(myRSConn_BT)
                            End If
                            bSuccess = myMeter.Connect
                        Catch
                            myMeter.Disconnect()
                            bSuccess = False
                        End Try
                        If bSuccess = False Then
                            If bIsCable = Connectby.cable Then
                                myRSConn = New RS232Connection(sPort, BaudRateType.Baud9600)
                                myMeter = New TeldaLor.PcLink.Meter.Td3018_527(myRSConn, 10, 50, 500, iretry)
                            Else
                                myRSConn_BT = New RS232Connection_forBT(sPort, BaudRateType.Baud9600)
                                myMeter = New TeldaLor.PcLink.Meter.Td3018_527(myRSConn_BT, 10, 50, 500, iretry)
                            End If
                            Try
                                bSuccess = myMeter.Connect
                                myMeter.GetMemoryData(0, 0)
                            Catch
                                bSuccess = False
                                If bIsCable = Connectby.cable Then
                                    myRSConn.DisconnectMeter()
                                Else
                                    myRSConn_BT.DisconnectMeter()
                                End If
                            End Try
                        End If
                    ' Unknown codes use auto-detection at the probed rate. For Bluetooth the code
                    ' sleeps before and after creating the connection. Success is declared once a
                    ' connection object exists, and any exception from detection reaches the Catch
                    ' below.
                    Case Else
                        If bIsCable = Connectby.cable Then
                            myRSConn = ConnectionManager.CreateRS232Connection(sPort, connectBaudRateType)
                            If myRSConn IsNot Nothing Then
                                myMeter = MeterManager.GetConnectedMeter(myRSConn)
                                bSuccess = True
                            End If
                        Else
                            If bIsCable = Connectby.V2_3 Then
                                Thread.Sleep(iV2_V3_delay)
                            End If
                            myRSConn_BT = ConnectionManager.CreateBTRS232Connection(sPort, connectBaudRateType)
                            If bIsCable = Connectby.V2_3 Then
                                Thread.Sleep(iV2_V3_delay)
                            End If
                            If myRSConn_BT IsNot Nothing Then
                                myMeter = MeterManager.GetConnectedMeter(myRSConn_BT)
                                bSuccess = True
                            End If
                        End If
                End Select
                ' Same project-number check as the HID path, with the same three classes excluded.
                ' A mismatch disconnects and clears success.
                If Not TypeOf myMeter Is TeldaLor.PcLink.Meter.Td3018_527 AndAlso Not TypeOf myMeter Is TeldaLor.PcLink.Meter.Td4222 AndAlso Not TypeOf myMeter Is TeldaLor.PcLink.Meter.Td4243 Then
                    If bSuccess = True Then

                        Dim mInfo As MeterInfo = myMeter.GetMeterInfo
                        Dim sProject As String = ""
                        If mInfo.ProjectNo.Length >= 6 Then
                            '2015/5/5 有些機器型號為15位數字 之前舊幾台為16 前6位   拿最後4位比對產品型號
                            sProject = mInfo.ProjectNo.Substring(2, 4)
                        Else '其他用長度為5的狀況，前1位 拿後4位比對
                            sProject = mInfo.ProjectNo.Substring(0, 4)
                        End If

                        If sProject.ToLower = MeterID.ToLower Then
                            bSuccess = True
                        Else
                            bSuccess = False
                            disConnect()
                        End If
                    End If
                End If

            Catch
                ' Any exception in the model-specific step reports failure. Unlike ConnectByHID,
                ' no disConnect is called here.
                bSuccess = False
            End Try
        End If
        Return bSuccess
    End Function
    ''' <summary>
    ''' Tests whether a meter answers on portName, trying baud rates when none is remembered. The
    ''' parameter bIsCable hides the field of the same name. Whatever happens, the connection it
    ''' opened is closed and set to Nothing before returning, so callers must open their own
    ''' connection afterwards. Its lasting effect is the Shared connectBaudRateType.
    ''' </summary>
    Private Function connectRS232(portName As String, sMeterID As String, bIsCable As Connectby) As Boolean
        Dim bSuccess As Boolean = False
        Try
            ' No rate is known yet, so rates are tried in order and the first one at which
            ' ConnectMeter returns True is remembered.
            If connectBaudRateType = BaudRateType.Baud0 Then
                Dim baudrate As BaudRateType = BaudRateType.Baud0
                Dim iFrom As Integer = 0
                Dim iTo As Integer = 1
                sMeterID = sMeterID.ToUpper
                Try
                    ' Only i = 0 and i = 1 run, because iTo is 1: 19200 first, then 9600. The
                    ' branches for 2 to 5 are reached only if iTo is raised. A Nothing connection
                    ' moves on to the next rate.
                    For i As Integer = iFrom To iTo
                        If i = 0 Then
                            baudrate = BaudRateType.Baud19200
                        ElseIf i = 1 Then
                            baudrate = BaudRateType.Baud9600
                        ElseIf i = 2 Then
                            baudrate = BaudRateType.Baud115200
                        ElseIf i = 3 Then
                            baudrate = BaudRateType.Baud38400
                        ElseIf i = 4 Then
                            baudrate = BaudRateType.Baud57600
                        ElseIf i = 5 Then
                            baudrate = BaudRateType.Baud0
                        End If
                        If bIsCable = Connectby.cable Then
                            myRSConn = ConnectionManager.CreateRS232Connection(portName, baudrate)
                            If myRSConn Is Nothing Then
                                bSuccess = False
                                Continue For
                            End If
                            bSuccess = myRSConn.ConnectMeter()
                            If bSuccess = True Then
                                ' Remembering the rate lets the next call skip probing. If the
                                ' first call finds 9600, the next call opens 9600 directly. If
                                ' that fails, it returns False and resets the rate to Baud0, and
                                ' the call after that probes again.
                                connectBaudRateType = baudrate
                                Exit For
                            End If
                        Else
                            ' In this Else branch the test always holds, since Connectby has only
                            ' two values. The sleep runs before the Nothing check, so a failed
                            ' creation still costs iV2_V3_delay.
                            If bIsCable = Connectby.V2_3 Then
                                myRSConn_BT = ConnectionManager.CreateBTRS232Connection(portName, baudrate)
                                Thread.Sleep(iV2_V3_delay)
                                If myRSConn_BT Is Nothing Then
                                    bSuccess = False
                                    Continue For
                                End If
                                bSuccess = myRSConn_BT.ConnectMeter()
                                If bSuccess = True Then
                                    connectBaudRateType = baudrate
                                    Exit For
                                End If
                            End If
                        End If
                    Next
                Catch
                    ' An exception stops the probe loop and closes and clears the connection for
                    ' this link kind. The method then returns False, because success was never
                    ' recorded.
                    If bIsCable = Connectby.cable Then
                        If myRSConn IsNot Nothing Then
                            myRSConn.DisconnectMeter()
                        End If
                        myRSConn = Nothing
                    Else
                        If myRSConn_BT IsNot Nothing Then
                            myRSConn_BT.DisconnectMeter()
                        End If
                        myRSConn_BT = Nothing
                    End If
                End Try
            Else
                If bIsCable = Connectby.cable Then
                    myRSConn = ConnectionManager.CreateRS232Connection(portName, connectBaudRateType)
                    If myRSConn Is Nothing Then
                        bSuccess = False
                    Else
                        bSuccess = myRSConn.ConnectMeter()
                        If bSuccess = False Then
                            ' A failure at the remembered rate clears it. This call is not
                            ' retried, but the next connectRS232 call probes again.
                            connectBaudRateType = BaudRateType.Baud0
                        End If
                    End If
                Else
                    myRSConn_BT = ConnectionManager.CreateBTRS232Connection(portName, connectBaudRateType)
                    If bIsCable = Connectby.V2_3 Then
                        Thread.Sleep(iV2_V3_delay)
                    End If
                    If myRSConn_BT Is Nothing Then
                        bSuccess = False
                    Else
                        bSuccess = myRSConn_BT.ConnectMeter()
                        If bSuccess = False Then
                            connectBaudRateType = BaudRateType.Baud0
                        End If
                    End If
                End If
            End If
        Catch
            bSuccess = False
            If bIsCable = Connectby.cable Then
                If myRSConn IsNot Nothing Then
                    myRSConn.DisconnectMeter()
                End If
                myRSConn = Nothing
            Else
                If myRSConn_BT IsNot Nothing Then
                    myRSConn_BT.DisconnectMeter()
                End If
                myRSConn_BT = Nothing
            End If
        End Try
        ' The probe connection is always released, even after success. ConnectByRS232 then builds
        ' its own connection on the same port.
        If bIsCable = Connectby.cable Then
            If myRSConn IsNot Nothing Then
                myRSConn.DisconnectMeter()
            End If
            myRSConn = Nothing
        Else
            If myRSConn_BT IsNot Nothing Then
                myRSConn_BT.DisconnectMeter()
            End If
            myRSConn_BT = Nothing
        End If
        Return bSuccess
    End Function
    ''' <summary>
    ''' Public entry point for closing the current meter and every Shared connection.
    ''' </summary>
    Public Sub DisConnect2Meter()
        disConnect()
    End Sub
    ''' <summary>
    ''' Closes the meter first, then the HID connection, then both serial connections. The HID
    ''' connection is closed but kept, while the serial ones are set to Nothing. Exceptions are
    ''' swallowed, so if one step throws, the remaining steps are skipped without any report.
    ''' </summary>
    Private Sub disConnect()
        Try
            If myMeter IsNot Nothing Then
                myMeter.Disconnect()
            End If
            If myConn IsNot Nothing Then
                myConn.DisconnectMeter()
            End If
            If myRSConn IsNot Nothing Then
                myRSConn.DisconnectMeter()
                myRSConn = Nothing
            End If
            If myRSConn_BT IsNot Nothing Then
                myRSConn_BT.DisconnectMeter()
                myRSConn_BT = Nothing
            End If
        Catch

        End Try
    End Sub

    ''' <summary>
    ''' In multi-user mode the saved user number is set to 1 and persisted, then user 1's records
    ''' are cleared. Otherwise user 0 is passed. The connection is closed afterwards in both cases,
    ''' and the result is clearMemory's.
    ''' </summary>
    Friend Function ClearRecord(bMultiUser As Boolean) As Boolean
        Dim bSuccess As Boolean = True
        If bMultiUser Then
            My.Settings.SUserNo = 1
            My.Settings.Save()
            bSuccess = clearMemory(CByte(My.Settings.SUserNo))
            disConnect() '0615 2.4  add
        Else
            bSuccess = clearMemory(0)
            disConnect() '0615 2.4  add
        End If
        Return bSuccess '0615 2.4  edit
    End Function
    ''' <summary>
    ''' Reconnects from the stored port and model code, then clears records. For project number
    ''' "3261" with sub-model "E", both User1 and User2 are cleared whatever UserNo says. Returns
    ''' True after clearing without disconnecting; it disconnects itself only on failure or an
    ''' exception.
    ''' </summary>
    Private Function clearMemory(UserNo As Byte) As Boolean
        Try
            Dim bSuccess As Boolean = False
            Dim sPortName As String = ""
            bSuccess = ConnectMeter(sMeterMAC_ComPort, MeterID, sPortName)
            If bSuccess Then
                ' The test always holds, since Connectby has only two values.
                If bIsCable = Connectby.cable OrElse bIsCable = Connectby.V2_3 Then
                    Dim mUserNo As MeterUserNo = UserNo
                    '1.11 TD3261E  add
                    Dim mInfo As MeterInfo = myMeter.GetMeterInfo
                    If mInfo.ProjectNo = "3261" AndAlso mInfo.SubModel.ToUpper = "E" Then
                        myMeter.ClearAllRecords(MeterUserNo.User1)
                        myMeter.ClearAllRecords(MeterUserNo.User2)
                    Else
                        myMeter.ClearAllRecords(mUserNo)
                    End If
                End If
                Return True
            Else
                disConnect()
                Return bSuccess
            End If
        Catch
            disConnect()
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Reconnects, writes the given date and time to the meter, and always disconnects afterwards.
    ''' A failed connection returns False without a message box.
    ''' </summary>
    Friend Function setTime(ByVal dateTime As DateTime, ByVal sMeterID As String) As Boolean
        Dim bSuccess As Boolean = False
        Dim sPortName As String = ""
        bSuccess = ConnectMeter(sMeterMAC_ComPort, MeterID, sPortName)
        If bSuccess Then
            Try
                If bIsCable = Connectby.cable OrElse bIsCable = Connectby.V2_3 Then
                    myMeter.SetDateTime(dateTime)
                End If
                bSuccess = True
            Catch
                bSuccess = False
            End Try
        End If
        disConnect()
        Return bSuccess
    End Function

    ''' <summary>
    ''' Reconnects, reads up to DataNum records for UserNo into DT, and always disconnects. A
    ''' connection failure shows the communication error here. A Nothing table from getLastNRecord,
    ''' which has already shown its own message, makes the result False.
    ''' </summary>
    Friend Function DownLoad(ByVal UserNo As Byte, ByVal DataNum As Integer, ByRef DT As DataTable) As Boolean
        Dim bOK As Boolean = True
        Dim sPortName As String = ""
        bOK = ConnectMeter(sMeterMAC_ComPort, MeterID, sPortName)
        If bOK Then
            DT = getLastNRecord(DataNum, UserNo)
            If DT Is Nothing Then
                bOK = False
            End If
        Else
            MessageBox.Show(MainForm.rm.GetString("Msg_ComError"), MainForm.APP_Title)
        End If
        disConnect()
        Return bOK
        '加入的機種若有資料傳送中斷問題,再加入此處
    End Function

    ''' <summary>
    ''' Reads up to N records from the already connected myMeter into a new DataTable and shows a
    ''' progress window while doing so. Returns Nothing when the meter holds no data, reports an
    ''' error count, or any step throws; each of these cases shows a message box first. In the
    ''' single-user path, a glucose row and a following row with the same date and time can be
    ''' merged into one row.
    ''' </summary>
    Public Function getLastNRecord(ByVal N As Short, ByVal userNo As Short) As DataTable
        Dim bOK As Boolean = True
        Dim DLS As New DownLoadState
        Dim bCombine As Boolean = False
        Dim dt As New DataTable
        ' The 17 columns are created without a type, so DataTable gives them String. The numbers
        ' assigned below are stored as text.
        dt.Columns.Add("UserNo")
        dt.Columns.Add("MDate")
        dt.Columns.Add("MTime")
        dt.Columns.Add("PParasType")
        dt.Columns.Add("PParasSubType")
        dt.Columns.Add("PValue1")
        dt.Columns.Add("PValue2")
        dt.Columns.Add("PValue3")
        dt.Columns.Add("PMeterSlotType")
        dt.Columns.Add("PAPSlot")
        dt.Columns.Add("SMPType")
        dt.Columns.Add("SValue1")
        dt.Columns.Add("Note")
        dt.Columns.Add("MeterNo")
        dt.Columns.Add("SaveDTime")
        dt.Columns.Add("PMeasuredStatus")
        dt.Columns.Add("SMeasuredStatus")
        Dim row As DataRow
        Try
            ' The meter info is read once. It drives the spec limits for GenBgmMeter and the
            ' combined two-user mode for model 3261 sub-model "E".
            Dim mInfo As MeterInfo = myMeter.GetMeterInfo 'add for 量血壓上下限值
            ' Spec limits are pushed only into GenBgmMeter. A row applies when the digits of its
            ' MeterID equal ProjectNo exactly: "XY-4243" gives "4243", which matches ProjectNo
            ' "4243" but not a longer ProjectNo.
            If TypeOf myMeter Is TeldaLor.PcLink.Meter.GenBgmMeter Then
                For Each r As DataRow In PublicFunction.dt_AllMeter.Rows
                    Dim iDevice As String = System.Text.RegularExpressions.Regex.Replace(r("MeterID").ToString, "[^0-9]", "")
                    If iDevice = mInfo.ProjectNo Then
                        ' The MPShow setting is written as binary, padded to eight digits and
                        ' reversed, so index 0 is the lowest bit. For example, 5 becomes "101",
                        ' then "00000101", then "10100000", which enables the glucose and CHOL
                        ' limits only.
                        Dim MeasuredStatusShow As String = System.Convert.ToString(Convert.ToInt32(dt_SoftSetting.Rows(0)("MPShow").ToString), 2)
                        MeasuredStatusShow = MeasuredStatusShow.PadLeft(8, "0"c)
                        Dim MeasuredStatusShowAry() As Char = MeasuredStatusShow.ToCharArray
                        Array.Reverse(MeasuredStatusShowAry)
                        If MeasuredStatusShowAry(0) = "1"c Then
                            If r("SpecGlucoseLow").ToString <> String.Empty Then CType(myMeter, TeldaLor.PcLink.Meter.GenBgmMeter).SpecGlucoseLow = Int32.Parse(r("SpecGlucoseLow").ToString)
                            If r("SpecGlucoseHigh").ToString <> String.Empty Then CType(myMeter, TeldaLor.PcLink.Meter.GenBgmMeter).SpecGlucoseHigh = Int32.Parse(r("SpecGlucoseHigh").ToString)
                        End If
                        If MeasuredStatusShowAry(1) = "1"c Then
                            If r("SpecKetoneLow").ToString <> String.Empty Then CType(myMeter, TeldaLor.PcLink.Meter.GenBgmMeter).SpecKetoneLow = Int32.Parse(r("SpecKetoneLow").ToString)
                            If r("SpecKetoneHigh").ToString <> String.Empty Then CType(myMeter, TeldaLor.PcLink.Meter.GenBgmMeter).SpecKetoneHigh = Int32.Parse(r("SpecKetoneHigh").ToString)
                        End If
                        If MeasuredStatusShowAry(2) = "1"c Then
                            If r("SpecCHOLLow").ToString <> String.Empty Then CType(myMeter, TeldaLor.PcLink.Meter.GenBgmMeter).SpecCHOLLow = Int32.Parse(r("SpecCHOLLow").ToString)
                            If r("SpecCHOLHigh").ToString <> String.Empty Then CType(myMeter, TeldaLor.PcLink.Meter.GenBgmMeter).SpecCHOLHigh = Int32.Parse(r("SpecCHOLHigh").ToString)
                        End If
                        If MeasuredStatusShowAry(3) = "1"c Then
                            If r("SpecUALow").ToString <> String.Empty Then CType(myMeter, TeldaLor.PcLink.Meter.GenBgmMeter).SpecUALow = Int32.Parse(r("SpecUALow").ToString)
                            If r("SpecUAHigh").ToString <> String.Empty Then CType(myMeter, TeldaLor.PcLink.Meter.GenBgmMeter).SpecUAHigh = Int32.Parse(r("SpecUAHigh").ToString)
                        End If
                        If MeasuredStatusShowAry(4) = "1"c Then
                            If r("SpecLACLow").ToString <> String.Empty Then CType(myMeter, TeldaLor.PcLink.Meter.GenBgmMeter).SpecLACLow = Int32.Parse(r("SpecLACLow").ToString)
                            If r("SpecLACHigh").ToString <> String.Empty Then CType(myMeter, TeldaLor.PcLink.Meter.GenBgmMeter).SpecLACHigh = Int32.Parse(r("SpecLACHigh").ToString)
                        End If
                        If MeasuredStatusShowAry(5) = "1"c Then
                            If r("SpecHbLow").ToString <> String.Empty Then CType(myMeter, TeldaLor.PcLink.Meter.GenBgmMeter).SpecHbLow = Int32.Parse(r("SpecHbLow").ToString)
                            If r("SpecHbHigh").ToString <> String.Empty Then CType(myMeter, TeldaLor.PcLink.Meter.GenBgmMeter).SpecHbHigh = Int32.Parse(r("SpecHbHigh").ToString)
                        End If
                        ' Either bit 6 or bit 7 enables the HCT limits.
                        If MeasuredStatusShowAry(6) = "1"c OrElse MeasuredStatusShowAry(7) = "1"c Then
                            If r("SpecHCTLow").ToString <> String.Empty Then CType(myMeter, TeldaLor.PcLink.Meter.GenBgmMeter).SpecHCTLow = Int32.Parse(r("SpecHCTLow").ToString)
                            If r("SpecHCTHigh").ToString <> String.Empty Then CType(myMeter, TeldaLor.PcLink.Meter.GenBgmMeter).SpecHCTHigh = Int32.Parse(r("SpecHCTHigh").ToString)
                        End If
                    End If
                Next
            End If
            Dim iU As Int32 = 0 'user A
            Dim iU2 As Int32 = 0 'user B
            Dim iTotal As Int32 = 0
            If mInfo.ProjectNo = "3261" AndAlso mInfo.SubModel.ToUpper = "E" Then
                bCombine = True '050421   此段移到此處 用於記錄 不分A B user資料
            End If
            If bCombine Then
                ' In combined mode the counts for both users are added to decide whether there is
                ' any data at all.
                iU = CInt(myMeter.GetRecordAmount(MeterUserNo.User1))
                iU2 = CInt(myMeter.GetRecordAmount(MeterUserNo.User2))
                iTotal = iU + iU2
                ' A total of 0 or 65535 means no data; a negative total means the library returned
                ' an error. Both cases return Nothing after showing a message.
                If iTotal = 0 OrElse iTotal = 65535 Then '資料為0狀況
                    MessageBox.Show(MainForm.rm.GetString("Msg_NoDataInMeter"), MainForm.APP_Title)
                    Return Nothing
                ElseIf iTotal < 0 Then
                    MessageBox.Show(MainForm.rm.GetString("Msg_DllError"), MainForm.APP_Title)
                    Return Nothing
                Else
                    ' Each user is capped at N separately, so up to 2N rows can be read. For
                    ' example, User1 with 8 records, User2 with 5 and N = 3 reads 3 + 3 records.
                    ' The progress maximum keeps the uncapped total of 13.
                    iU = Math.Min(iU, N)
                    iU2 = Math.Min(iU2, N)
                    DLS.Owner = Form.ActiveForm
                    DLS.Label1.Text = "abc"
                    DLS.ProgressBar1.Maximum = iTotal
                    DLS.Show()
                    Dim iCounter As Integer = 0 'add 軟體備份記錄用
                    ' The group number, 1 then 2, is passed to GetRecord as the user number, and
                    ' iU is reused to hold User2's capped count.
                    For iGroup As Int32 = 1 To 2
                        If iGroup = 2 Then
                            iU = iU2 '重新使用變數，此處iU表示B user的資料量
                        End If
                        For i As Integer = 0 To iU - 1
                            iCounter += 1 'add
                            DLS.setContent(MainForm.rm.GetString("Download") & "...")
                            row = dt.NewRow
                            ' Defaults for the fields a record does not fill. A measured status of
                            ' 3 stays in place unless the record type sets one.
                            row("UserNo") = 0
                            row("SMPType") = 0
                            row("SValue1") = 0
                            row("PAPSlot") = 0
                            row("Note") = String.Empty
                            row("MeterNo") = 0
                            row("SaveDTime") = " "
                            row("PMeasuredStatus") = 3
                            row("SMeasuredStatus") = 3
                            Dim o As Object = myMeter.GetRecord(i, iGroup) 'Record (i, MeterUserNo.User2 = 2)
                            '取出資料
                            If o IsNot Nothing Then
                                Dim dt_date As DateTime
                                ' The type name is tested by substring, so "BloodGlucose2in1" must
                                ' be checked before "BloodGlucose". Reversing the order would send
                                ' two-in-one records to the plain glucose branch.
                                If o.GetType.ToString.Contains("BloodGlucose2in1") Then
                                    Dim bg As BloodGlucose2in1 = CType(o, BloodGlucose2in1)
                                    dt_date = bg.MeasureDateTime
                                    ' The date becomes year/month/day and the time hours:minutes,
                                    ' with two-digit fields. Month 3 and day 7 give "/03/07", and
                                    ' 9:05 gives "09:05".
                                    row("MDate") = dt_date.Year & "/" & dt_date.Month.ToString("00") & "/" & dt_date.Day.ToString("00")
                                    row("MTime") = dt_date.Hour.ToString("00") & ":" & dt_date.Minute.ToString("00")
                                    ' PParasType codes used here: 3 for two-in-one glucose, 0 for
                                    ' glucose, 1 for blood pressure, 2 for temperature.
                                    row("PParasType") = 3
                                    row("PParasSubType") = CType(bg.BloodPara2, Int32).ToString
                                    row("PMeasuredStatus") = CType(bg.MeasuredStatus, Int32)
                                    row("PValue1") = bg.Glucose.ToString
                                    row("PValue2") = "0"
                                    row("PValue3") = "0"
                                    row("PMeterSlotType") = CType(bg.BloodPara1, Int32).ToString
                                ElseIf o.GetType.ToString.Contains("BloodGlucose") Then
                                    Dim bg As BloodGlucose = CType(o, BloodGlucose)
                                    dt_date = bg.MeasureDateTime
                                    row("MDate") = dt_date.Year & "/" & dt_date.Month.ToString("00") & "/" & dt_date.Day.ToString("00")
                                    row("MTime") = dt_date.Hour.ToString("00") & ":" & dt_date.Minute.ToString("00")
                                    row("PParasType") = 0
                                    row("PParasSubType") = CType(bg.BloodPara2, Int32).ToString
                                    row("PMeasuredStatus") = CType(bg.MeasuredStatus, Int32)
                                    row("PValue1") = bg.Value.ToString
                                    row("PValue2") = "0"
                                    row("PValue3") = "0"
                                    row("PMeterSlotType") = CType(bg.BloodPara1, Int32).ToString
                                ElseIf o.GetType.ToString.Contains("BloodPressure") Then
                                    Dim bp As BloodPressure = CType(o, BloodPressure)
                                    dt_date = bp.MeasureDateTime
                                    row("MDate") = dt_date.Year & "/" & dt_date.Month.ToString("00") & "/" & dt_date.Day.ToString("00")
                                    row("MTime") = dt_date.Hour.ToString("00") & ":" & dt_date.Minute.ToString("00")
                                    row("PParasType") = 1
                                    row("PParasSubType") = "0"
                                    row("PValue1") = bp.Systolic.ToString
                                    row("PValue2") = bp.Diastolic.ToString
                                    row("PValue3") = bp.Pulse.ToString
                                    row("PMeterSlotType") = "0"
                                ElseIf o.GetType.ToString.Contains("Temperature") Then
                                    Dim t As Temperature = CType(o, Temperature)
                                    dt_date = t.MeasureDateTime
                                    row("MDate") = dt_date.Year & "/" & dt_date.Month.ToString("00") & "/" & dt_date.Day.ToString("00")
                                    row("MTime") = dt_date.Hour.ToString("00") & ":" & dt_date.Minute.ToString("00")
                                    row("PParasType") = 2
                                    row("PParasSubType") = CType(t.ObjectType, Int32).ToString
                                    ' Temperatures are stored as integer tenths: an object
                                    ' temperature of 36.5 becomes "365" and an ambient temperature
                                    ' of 25.3 becomes "253".
                                    row("PValue1") = Convert.ToInt32(t.ObjectTemperature * 10).ToString
                                    row("PValue2") = Convert.ToInt32(t.AmbientTemperature * 10).ToString
                                    row("PValue3") = "0"
                                    row("PMeterSlotType") = "0"
                                Else
                                    ' An unrecognized record type stops reading, after showing the
                                    ' read-error message below.
                                    bOK = False
                                End If
                                If bOK = True Then
                                    dt.Rows.Add(row)
                                Else
                                    MessageBox.Show(MainForm.rm.GetString("Msg_ReadMeterData"), MainForm.APP_Title)
                                    Exit For
                                End If
                            Else
                                MessageBox.Show(MainForm.rm.GetString("Msg_ReadMeterData"), MainForm.APP_Title) '傳輸資料失敗 add
                                Exit For 'add
                            End If
                        Next
                    Next
                End If
            Else
                If bIsCable = Connectby.cable OrElse bIsCable = Connectby.V2_3 Then
                    ' The test always holds, since Connectby has only two values, so the count is
                    ' always read for userNo.
                    iTotal = CInt(myMeter.GetRecordAmount(userNo)) '實際記錄資料量
                End If
                ' Keeps the meter's uncapped count. Comparing it with the capped iTotal later
                ' tells whether fewer records are being read than the meter holds.
                Dim iTotalCopy As Int32 = iTotal
                If iTotal = 0 OrElse iTotal = 65535 Then '資料為0狀況
                    MessageBox.Show(MainForm.rm.GetString("Msg_NoDataInMeter"), MainForm.APP_Title)
                    Return Nothing
                ElseIf iTotal < 0 Then
                    MessageBox.Show(MainForm.rm.GetString("Msg_DllError"), MainForm.APP_Title)
                    Return Nothing
                Else
                    iTotal = Math.Min(iTotal, N)
                    DLS.Owner = Form.ActiveForm
                    DLS.Label1.Text = "abc"
                    Dim bBG2in1 As Boolean = False
                    Dim bHasReadData As Boolean = False
                    ' When N is 1 and the meter holds more records, one extra record is read so
                    ' that a paired second result can be merged. For example, 10 records and N = 1
                    ' give iTotal = 2.
                    If iTotalCopy <> iTotal AndAlso iTotal = 1 Then
                        bBG2in1 = True
                        iTotal += 1
                    End If
                    DLS.ProgressBar1.Maximum = iTotal
                    DLS.Show()
                    ' A merge below can raise iTotal, so the bound is read again on every pass.
                    Dim i As Integer = 0
                    Do While i < iTotal
                        DLS.setContent(MainForm.rm.GetString("Download") & "...")
                        row = dt.NewRow
                        row("UserNo") = 0
                        row("SMPType") = 0
                        row("SValue1") = 0
                        row("PAPSlot") = 0
                        row("Note") = String.Empty
                        row("MeterNo") = 0
                        row("SaveDTime") = " "
                        row("PMeasuredStatus") = 3
                        row("SMeasuredStatus") = 3
                        ' Records are read by index from 0 upward for the requested user.
                        Dim o As Object = myMeter.GetRecord(i, userNo) 'Record (i, MeterUserNo.User2 = 2)

                        If o IsNot Nothing Then

                            Dim dt_date As DateTime
                            If o.GetType.ToString.Contains("BloodGlucose2in1") Then
                                Dim bg As BloodGlucose2in1 = CType(o, BloodGlucose2in1)
                                dt_date = bg.MeasureDateTime
                                row("MDate") = dt_date.Year & "/" & dt_date.Month.ToString("00") & "/" & dt_date.Day.ToString("00")
                                row("MTime") = dt_date.Hour.ToString("00") & ":" & dt_date.Minute.ToString("00")
                                row("PParasType") = 3
                                row("PParasSubType") = CType(bg.BloodPara2, Int32).ToString
                                row("PMeasuredStatus") = CType(bg.MeasuredStatus, Int32)
                                row("PValue1") = bg.Glucose.ToString
                                row("PValue2") = "0"
                                row("PValue3") = "0"
                                row("PMeterSlotType") = CType(bg.BloodPara1, Int32).ToString
                            ElseIf o.GetType.ToString.Contains("BloodGlucose") Then

                                Dim bg As BloodGlucose = CType(o, BloodGlucose)
                                dt_date = bg.MeasureDateTime
                                row("MDate") = dt_date.Year & "/" & dt_date.Month.ToString("00") & "/" & dt_date.Day.ToString("00")
                                row("MTime") = dt_date.Hour.ToString("00") & ":" & dt_date.Minute.ToString("00")
                                row("PParasType") = 0
                                row("PParasSubType") = CType(bg.BloodPara2, Int32).ToString
                                row("PMeasuredStatus") = CType(bg.MeasuredStatus, Int32)
                                row("PValue1") = bg.Value.ToString
                                row("PValue2") = "0"
                                row("PValue3") = "0"
                                row("PMeterSlotType") = CType(bg.BloodPara1, Int32).ToString
                            ElseIf o.GetType.ToString.Contains("BloodPressure") Then
                                Dim bp As BloodPressure = CType(o, BloodPressure)
                                dt_date = bp.MeasureDateTime
                                row("MDate") = dt_date.Year & "/" & dt_date.Month.ToString("00") & "/" & dt_date.Day.ToString("00")
                                row("MTime") = dt_date.Hour.ToString("00") & ":" & dt_date.Minute.ToString("00")
                                row("PParasType") = 1
                                row("PParasSubType") = "0"
                                row("PValue1") = bp.Systolic.ToString
                                row("PValue2") = bp.Diastolic.ToString
                                row("PValue3") = bp.Pulse.ToString
                                row("PMeterSlotType") = "0"
                            ElseIf o.GetType.ToString.Contains("Temperature") Then
                                Dim t As Temperature = CType(o, Temperature)
                                dt_date = t.MeasureDateTime
                                row("MDate") = dt_date.Year & "/" & dt_date.Month.ToString("00") & "/" & dt_date.Day.ToString("00")
                                row("MTime") = dt_date.Hour.ToString("00") & ":" & dt_date.Minute.ToString("00")
                                row("PParasType") = 2
                                row("PParasSubType") = CType(t.ObjectType, Int32).ToString
                                ' Temperature rows in this path set status 0, replacing the
                                ' default 3.
                                row("PMeasuredStatus") = 0
                                row("PValue1") = Convert.ToInt32(t.ObjectTemperature * 10).ToString
                                row("PValue2") = Convert.ToInt32(t.AmbientTemperature * 10).ToString
                                row("PValue3") = "0"
                                row("PMeterSlotType") = "0"
                            Else
                                bOK = False
                            End If
                            If bOK = True Then
                                dt.Rows.Add(row)
                            Else
                                MessageBox.Show(MainForm.rm.GetString("Msg_ReadMeterData"), MainForm.APP_Title)
                                Exit Do
                            End If
                            ' Two consecutive rows with the same date and time, where the newer
                            ' one has PMeterSlotType "3", are merged. The newer row's sub-type,
                            ' value and status move into the older row's SMPType, SValue1 and
                            ' SMeasuredStatus columns, and the newer row is removed. Two rows at
                            ' "…/03/07" "09:05", the second with slot type "3", therefore become
                            ' one row.
                            If dt.Rows.Count >= 2 Then
                                If dt.Rows(dt.Rows.Count - 2)("MDate").ToString = dt.Rows(dt.Rows.Count - 1)("MDate").ToString AndAlso dt.Rows(dt.Rows.Count - 2)("MTime").ToString = dt.Rows(dt.Rows.Count - 1)("MTime").ToString Then
                                    If dt.Rows(dt.Rows.Count - 1)("PMeterSlotType").ToString = "3" Then
                                        bHasReadData = True
                                        dt.Rows(dt.Rows.Count - 2)("SMPType") = dt.Rows(dt.Rows.Count - 1)("PParasSubType").ToString
                                        dt.Rows(dt.Rows.Count - 2)("SValue1") = dt.Rows(dt.Rows.Count - 1)("PValue1").ToString
                                        dt.Rows(dt.Rows.Count - 2)("SMeasuredStatus") = dt.Rows(dt.Rows.Count - 1)("PMeasuredStatus").ToString
                                        dt.Rows.RemoveAt(dt.Rows.Count - 1)
                                        ' After a merge, the bound is widened so that N merged
                                        ' rows can be reached. With 10 records and N = 3, 3 × 2 =
                                        ' 6 is not above 10, so 6 records are read. With 5 records
                                        ' and N = 3, 6 is above 5, so iTotal falls back to all 5.
                                        If iTotalCopy <> iTotal Then '代表複合測試
                                            If Math.Min(iTotalCopy, N) * 2 > iTotalCopy Then
                                                iTotal = iTotalCopy 'exp1血糖N 3,減1 此上述多塞一筆 但不是i<3 合併時已抓五筆 N = iTotal 5 因沒有設定第五筆
                                            Else
                                                iTotal = Math.Min(iTotalCopy, N) * 2 'exp2血糖N 6尿酸N 1
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        Else
                            MessageBox.Show(MainForm.rm.GetString("Msg_ReadMeterData"), MainForm.APP_Title)
                            Exit Do
                        End If
                        i += 1
                    Loop
                    If bBG2in1 Then
                        ' When the extra record from the N = 1 case was not merged, it is dropped,
                        ' so only one row is returned.
                        If Not bHasReadData Then    '只有test血糖，不test尿酸，N只設定為1，此時要把多塞進來的一筆刪掉
                            dt.Rows.RemoveAt(dt.Rows.Count - 1)
                        End If
                    End If
                End If
            End If
            ' Keeps the progress window up for a moment while the message queue is processed, then
            ' closes it.
            wait_UI(500)
            DLS.Close()
            Return dt
        Catch
            ' Any exception while reading shows the read-error message, closes the connection and
            ' the progress window, and returns Nothing.
            MessageBox.Show(MainForm.rm.GetString("Msg_ReadMeterData"), MainForm.APP_Title)
            disConnect()
            DLS.Close()
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Calls Application.DoEvents in a loop so the window stays responsive. It compares the
    ''' Milliseconds component of the elapsed TimeSpan, which runs from 0 to 999, with iWait.
    ''' </summary>
    Private Sub wait_UI(ByVal iWait As Integer)
        Dim dt_start As DateTime = DateTime.Now
        Dim dt_now As DateTime
        Dim ts As TimeSpan
        Do
            Application.DoEvents()
            dt_now = DateTime.Now
            ts = dt_now - dt_start
            If ts.Milliseconds > iWait Then
                Exit Do
            End If
        Loop
    End Sub
    ''' <summary>
    ''' Same as DownLoad, but first reads the target ranges into the user profile, using the same
    ''' connection before the records are read.
    ''' </summary>
    Friend Function DownLoad_And_ReadTarget(ByVal UserNo As Byte, ByVal DataNum As Integer, ByRef DT As DataTable) As Boolean
        Dim bOK As Boolean = True
        Dim sPortName As String = ""
        bOK = ConnectMeter(sMeterMAC_ComPort, MeterID, sPortName)
        If bOK Then
            ReadBGTarget_no_Connect()
            DT = getLastNRecord(DataNum, UserNo)
            If DT Is Nothing Then
                bOK = False
            End If
        Else
            MessageBox.Show(MainForm.rm.GetString("Msg_ComError"), MainForm.APP_Title)
        End If
        disConnect()
        Return bOK
    End Function

    ''' <summary>
    ''' Walks the MPShow bits from the lowest upward. For every enabled measurement of a supported
    ''' kind, it reads the target range of each of its three variants from the connected meter. Only
    ''' ranges the meter returns successfully are saved to the current user profile.
    ''' </summary>
    Friend Sub ReadBGTarget_no_Connect()
        Dim iind As Integer = 0
        getSoftwareSetting("MPShow")
        Dim sMeasure_PA As String = System.Convert.ToString(Convert.ToInt32(dt_SoftSetting.Rows(0)("MPShow").ToString), 2)
        ' The rightmost binary digit is handled first and iind counts bit positions. MPShow 5
        ' gives "101": iind 0 is handled, iind 1 is skipped, and iind 2 is handled.
        While sMeasure_PA.Length > 0
            Dim s As String = sMeasure_PA.Substring(sMeasure_PA.Length - 1, 1)
            If s = "1" Then
                Dim mMeasure As GetDBData.Meter_Measure = DB2LocalResource("MPShow", iind)
                If mMeasure.Name IsNot Nothing AndAlso mMeasure.Name <> String.Empty Then
                    Select Case mMeasure.measureType '改成PC或AC
                        Case GetDBData.MeasureType.Glucose, GetDBData.MeasureType.Ketone, GetDBData.MeasureType.CHOL, GetDBData.MeasureType.UA, GetDBData.MeasureType.Lactate, GetDBData.MeasureType.Hb, GetDBData.MeasureType.HCT
                            ' Variants are requested at indices 2, 1 and 0. Each result passes
                            ' through ReadBGTargetRange and getUserProfileParameters_TargetRange,
                            ' which together cover the Gen, AC and PC types.
                            For index As Int32 = 2 To 0 Step -1
                                Dim ilow As Int32 = 0
                                Dim ihigh As Int32 = 0
                                Dim mMeasure_PX As GetDBData.Meter_Measure = DB2LocalResource_2(mMeasure.measureType, index, False)
                                If mMeasure_PX.Name IsNot Nothing AndAlso mMeasure_PX.Name <> String.Empty Then
                                    ' Only a pass is saved. A fail or NoSupport result for one
                                    ' variant leaves the profile unchanged and the loop goes on.
                                    Select Case ReadBGTargetRange(mMeasure_PX.measureType, ilow, ihigh)
                                        Case PublicFunction.ReadWriteTargetRange.pass
                                            SaveUserProfile(getUserProfileParameters_TargetRange(mMeasure_PX.measureType, ilow, ihigh))
                                    End Select
                                End If
                            Next
                    End Select
                End If
            End If
            sMeasure_PA = sMeasure_PA.Substring(0, sMeasure_PA.Length - 1)
            iind += 1
        End While

    End Sub
    ''' <summary>
    ''' Reconnects, reads the target ranges into the user profile, and always disconnects. It shows
    ''' the communication error only when connecting fails, and returns the connection result.
    ''' </summary>
    Friend Function ReadBGTarget() As Boolean
        Dim bSuccess As Boolean = True
        Dim sPortName As String = ""
        bSuccess = ConnectMeter(sMeterMAC_ComPort, MeterID, sPortName)
        If bSuccess Then
            ReadBGTarget_no_Connect()
        Else
            MessageBox.Show(MainForm.rm.GetString("Msg_ComError"), MainForm.APP_Title)
        End If
        disConnect()
        Return bSuccess
    End Function

    ''' <summary>
    ''' Builds the Name/Value table that SaveUserProfile receives: a UserNo row from the current
    ''' profile, then a lower and an upper row. Glucose_AC with 70 and 130 gives (UserNo, …),
    ''' ("TargetBG_AC_L", "70") and ("TargetBG_AC_U", "130"). Types outside the 21 listed cases
    ''' return Nothing.
    ''' </summary>
    Private Function getUserProfileParameters_TargetRange(ByVal measureType As GetDBData.MeasureType, lowRange As Int32, highRange As Int32) As DataTable
        Dim dt As New DataTable
        dt.Columns.Add("Name", GetType(String))
        dt.Columns.Add("Value", GetType(String))

        dt.Rows.Add("UserNo", dr_Now_UserProfile("UserNo").ToString)
        Select Case measureType
            Case GetDBData.MeasureType.Glucose_Gen
                dt.Rows.Add("TargetBG_L", lowRange.ToString)
                dt.Rows.Add("TargetBG_U", highRange.ToString)
            Case GetDBData.MeasureType.Ketone_Gen
                dt.Rows.Add("TargetKetone_L", lowRange.ToString)
                dt.Rows.Add("TargetKetone_U", highRange.ToString)
            Case GetDBData.MeasureType.CHOL_Gen
                dt.Rows.Add("TargetCHOL_L", lowRange.ToString)
                dt.Rows.Add("TargetCHOL_U", highRange.ToString)
            Case GetDBData.MeasureType.UA_Gen
                dt.Rows.Add("TargetUA_L", lowRange.ToString)
                dt.Rows.Add("TargetUA_U", highRange.ToString)
            Case GetDBData.MeasureType.Lactate_Gen
                dt.Rows.Add("TargetLAC_L", lowRange.ToString)
                dt.Rows.Add("TargetLAC_U", highRange.ToString)
            Case GetDBData.MeasureType.Hb_Gen
                dt.Rows.Add("TargetHb_L", lowRange.ToString)
                dt.Rows.Add("TargetHb_U", highRange.ToString)
            Case GetDBData.MeasureType.HCT_Gen
                dt.Rows.Add("TargetHCT_L", lowRange.ToString)
                dt.Rows.Add("TargetHCT_U", highRange.ToString)

            Case GetDBData.MeasureType.Glucose_AC
                dt.Rows.Add("TargetBG_AC_L", lowRange.ToString)
                dt.Rows.Add("TargetBG_AC_U", highRange.ToString)
            Case GetDBData.MeasureType.Ketone_AC
                dt.Rows.Add("TargetKetone_AC_L", lowRange.ToString)
                dt.Rows.Add("TargetKetone_AC_U", highRange.ToString)
            Case GetDBData.MeasureType.CHOL_AC
                dt.Rows.Add("TargetCHOL_AC_L", lowRange.ToString)
                dt.Rows.Add("TargetCHOL_AC_U", highRange.ToString)
            Case GetDBData.MeasureType.UA_AC
                dt.Rows.Add("TargetUA_AC_L", lowRange.ToString)
                dt.Rows.Add("TargetUA_AC_U", highRange.ToString)
            Case GetDBData.MeasureType.Lactate_AC
                dt.Rows.Add("TargetLAC_AC_L", lowRange.ToString)
                dt.Rows.Add("TargetLAC_AC_U", highRange.ToString)
            Case GetDBData.MeasureType.Hb_AC
                dt.Rows.Add("TargetHb_AC_L", lowRange.ToString)
                dt.Rows.Add("TargetHb_AC_U", highRange.ToString)
            Case GetDBData.MeasureType.HCT_AC
                dt.Rows.Add("TargetHCT_AC_L", lowRange.ToString)
                dt.Rows.Add("TargetHCT_AC_U", highRange.ToString)

            Case GetDBData.MeasureType.Glucose_PC
                dt.Rows.Add("TargetBG_PC_L", lowRange.ToString)
                dt.Rows.Add("TargetBG_PC_U", highRange.ToString)
            Case GetDBData.MeasureType.Ketone_PC
                dt.Rows.Add("TargetKetone_PC_L", lowRange.ToString)
                dt.Rows.Add("TargetKetone_PC_U", highRange.ToString)
            Case GetDBData.MeasureType.CHOL_PC
                dt.Rows.Add("TargetCHOL_PC_L", lowRange.ToString)
                dt.Rows.Add("TargetCHOL_PC_U", highRange.ToString)
            Case GetDBData.MeasureType.UA_PC
                dt.Rows.Add("TargetUA_PC_L", lowRange.ToString)
                dt.Rows.Add("TargetUA_PC_U", highRange.ToString)
            Case GetDBData.MeasureType.Lactate_PC
                dt.Rows.Add("TargetLAC_PC_L", lowRange.ToString)
                dt.Rows.Add("TargetLAC_PC_U", highRange.ToString)
            Case GetDBData.MeasureType.Hb_PC
                dt.Rows.Add("TargetHb_PC_L", lowRange.ToString)
                dt.Rows.Add("TargetHb_PC_U", highRange.ToString)
            Case GetDBData.MeasureType.HCT_PC
                dt.Rows.Add("TargetHCT_PC_L", lowRange.ToString)
                dt.Rows.Add("TargetHCT_PC_U", highRange.ToString)
            Case Else
                Return Nothing
        End Select
        Return dt
    End Function
    ''' <summary>
    ''' Returns NoSupport when the meter's project number does not start with "4", when the measure
    ''' type has no parameter mapping, or when the meter throws NotSupportCommand. Otherwise it
    ''' returns pass or fail. lowValue and HighValue are written only on pass, so the caller's
    ''' values stay unchanged otherwise.
    ''' </summary>
    Private Function ReadBGTargetRange(ByVal measureType As GetDBData.MeasureType, ByRef lowValue As Int32, ByRef HighValue As Int32) As PublicFunction.ReadWriteTargetRange
        Dim bSetTargetBG As Boolean = True

        If bIsCable = Connectby.cable OrElse bIsCable = Connectby.V2_3 Then

            Dim mInfo As MeterInfo = myMeter.GetMeterInfo
            ' Target ranges are handled only for meters whose project number starts with "4".
            ' "4231" qualifies and "3213" does not.
            If Not mInfo.ProjectNo.StartsWith("4") Then
                bSetTargetBG = False
            End If
        End If

        If bSetTargetBG = False Then
            Return PublicFunction.ReadWriteTargetRange.NoSupport
        End If

        Dim bpType As TeldaLor.PcLink.Meter.Record.BloodParameter1
        ' Each type family maps to one range slot: Gen types to Strip, AC types to
        ' FastinAfterMeal, PC types to BeforePostMeal.
        Select Case measureType
            Case GetDBData.MeasureType.Glucose_Gen, GetDBData.MeasureType.Ketone_Gen, GetDBData.MeasureType.CHOL_Gen, GetDBData.MeasureType.UA_Gen, GetDBData.MeasureType.Lactate_Gen, GetDBData.MeasureType.Hb_Gen, GetDBData.MeasureType.HCT_Gen
                bpType = TeldaLor.PcLink.Meter.Record.BloodParameter1.Strip
            Case GetDBData.MeasureType.Glucose_AC, GetDBData.MeasureType.Ketone_AC, GetDBData.MeasureType.CHOL_AC, GetDBData.MeasureType.UA_AC, GetDBData.MeasureType.Lactate_AC, GetDBData.MeasureType.Hb_AC, GetDBData.MeasureType.HCT_AC
                bpType = TeldaLor.PcLink.Meter.Record.BloodParameter1.FastinAfterMeal
            Case GetDBData.MeasureType.Glucose_PC, GetDBData.MeasureType.Ketone_PC, GetDBData.MeasureType.CHOL_PC, GetDBData.MeasureType.UA_PC, GetDBData.MeasureType.Lactate_PC, GetDBData.MeasureType.Hb_PC, GetDBData.MeasureType.HCT_PC
                bpType = TeldaLor.PcLink.Meter.Record.BloodParameter1.BeforePostMeal
            Case Else
                Return PublicFunction.ReadWriteTargetRange.NoSupport
        End Select
        Dim bOK As Boolean = False
        Dim iLow As Int32 = 0
        Dim iHigh As Int32 = 0
        Try
            If bIsCable = Connectby.cable OrElse bIsCable = Connectby.V2_3 Then
                ' The meter is treated as a GenBgmMeter. Another meter class throws
                ' InvalidCastException, which is caught below; its name does not match, so the
                ' result is fail.
                bOK = CType(myMeter, GenBgmMeter).ReadBGTargetRange(bpType, iLow, iHigh)
            End If
        Catch ex As Exception
            ' The exception is identified by its full type name string. Any other exception leaves
            ' bOK False and produces fail.
            Select Case ex.GetType.ToString
                Case "TeldaLor.PcLink.Exceptions.NotSupportCommand"
                    Return PublicFunction.ReadWriteTargetRange.NoSupport
            End Select
        End Try

        If bOK Then
            lowValue = iLow
            HighValue = iHigh
        End If
        If bOK Then
            Return PublicFunction.ReadWriteTargetRange.pass
        Else
            Return PublicFunction.ReadWriteTargetRange.fail
        End If

    End Function
    ''' <summary>
    ''' Writes each target range in DT to the meter and returns a code: 1 when every write
    ''' succeeded, 0 when any write failed, no row had a supported type, or an error occurred, and 2
    ''' when the connection failed, the meter does not handle ranges, or it reports
    ''' NotSupportCommand. The connection is always closed before returning.
    ''' </summary>
    Friend Function setTaregt(ByVal DT As DataTable) As Int32
        Try
            '僅支援 4
            Dim bSuccess As Boolean = True
            Dim sPortName As String = ""
            bSuccess = ConnectMeter(sMeterMAC_ComPort, MeterID, sPortName)
            If bSuccess = False Then
                MessageBox.Show(MainForm.rm.GetString("Msg_ComError"), MainForm.APP_Title)
            ElseIf bIsCable = Connectby.cable OrElse bIsCable = Connectby.V2_3 Then
                Dim mInfo As MeterInfo = myMeter.GetMeterInfo
                ' Only meters whose project number starts with "4" accept ranges. Any other meter
                ' returns 2 without writing anything.
                If Not mInfo.ProjectNo.StartsWith("4") Then
                    bSuccess = False
                End If
            End If
            If bSuccess = False Then
                disConnect() '0615 2.4  add
                Return 2
            End If
            If bSuccess = True Then
                Dim aryList As New List(Of Boolean)
                For iInd As Int32 = 0 To DT.Rows.Count - 1
                    Dim mRow As DataRow = DT.Rows(iInd)
                    Dim BG_Type As Int32 = CInt(mRow("BG_Type").ToString)
                    ' Limits are rounded down to whole numbers: 70.9 becomes 70 and -0.5 becomes
                    ' -1.
                    Dim iLow As Int32 = CInt(Math.Floor(CDbl(mRow("Lower_Value").ToString)))
                    Dim iHigh As Int32 = CInt(Math.Floor(CDbl(mRow("Upper_Value").ToString)))
                    Dim bpType As TeldaLor.PcLink.Meter.Record.BloodParameter1
                    ' BG_Type is compared as an integer with the measure type values. Rows of any
                    ' other type are skipped and add nothing to the results.
                    Select Case BG_Type
                        Case GetDBData.MeasureType.Glucose_Gen, GetDBData.MeasureType.Ketone_Gen, GetDBData.MeasureType.CHOL_Gen, GetDBData.MeasureType.UA_Gen, GetDBData.MeasureType.Lactate_Gen, GetDBData.MeasureType.Hb_Gen, GetDBData.MeasureType.HCT_Gen
                            bpType = TeldaLor.PcLink.Meter.Record.BloodParameter1.Strip
                        Case GetDBData.MeasureType.Glucose_AC, GetDBData.MeasureType.Ketone_AC, GetDBData.MeasureType.CHOL_AC, GetDBData.MeasureType.UA_AC, GetDBData.MeasureType.Lactate_AC, GetDBData.MeasureType.Hb_AC, GetDBData.MeasureType.HCT_AC
                            bpType = TeldaLor.PcLink.Meter.Record.BloodParameter1.FastinAfterMeal
                        Case GetDBData.MeasureType.Glucose_PC, GetDBData.MeasureType.Ketone_PC, GetDBData.MeasureType.CHOL_PC, GetDBData.MeasureType.UA_PC, GetDBData.MeasureType.Lactate_PC, GetDBData.MeasureType.Hb_PC, GetDBData.MeasureType.HCT_PC
                            bpType = TeldaLor.PcLink.Meter.Record.BloodParameter1.BeforePostMeal
                        Case Else
                            Continue For
                    End Select
                    '0623   2.4.1   add
                    If bIsCable = Connectby.cable OrElse bIsCable = Connectby.V2_3 Then
                        aryList.Add(CType(myMeter, GenBgmMeter).WriteBGTargetRange(bpType, iLow, iHigh))
                    End If
                Next
                ' All write results are combined with AND, so a single False write gives 0. An
                ' empty result list, for example when every row had an unsupported type, also
                ' gives 0.
                For i As Int32 = 0 To aryList.Count - 1
                    bSuccess = bSuccess AndAlso aryList(i)
                Next
                If aryList.Count = 0 Then bSuccess = False
            End If
            disConnect() '0615 2.4  add
            If bSuccess = True Then
                Return 1
            Else
                Return 0
            End If
        Catch ex As Exception
            disConnect() '0615 2.4  add
            ' A NotSupportCommand exception is recognized by type name and gives 2. Every other
            ' exception gives 0, and the connection is closed in both cases.
            If ex.GetType.ToString.Contains("NotSupportCommand") Then
                Return 2
            End If
            Return 0
        End Try
    End Function
End Class
