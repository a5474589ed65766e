' Connects to up to three CAD server instances over COM and sends them numbered commands through
' one late-bound call. Init creates each instance by ProgID and asks it for two strings through
' DrwPath. If more than one instance answers, the user picks one in a dialog, and the chosen
' object stays in m_IfCom. Callers then fill the shared m_data record, set action to a WPSCONST
' code and call DoCommand, which passes every field to the server's wps method. Init must run
' first, because it creates m_data and sets m_IfCom. Option Strict Off is what lets the untyped
' wps and CreateObject calls bind at run time.
Option Strict Off
Option Explicit On
Imports System.Runtime.InteropServices
Imports VB = Microsoft.VisualBasic
''' <summary>
''' Integer codes for the action field of wpsData, grouped in numeric ranges (30s, 40s and 50s,
''' 300s, 400s, 600s, 700s, 900s). The code here sends cPROJECT and sets cGetPoint.
''' </summary>
Public Class WPSCONST

Public Const SOLREVO_TREE_MAINPROG = 0
Public Const SOLREVO_TREE_GEBPROG = 1
Public Const SOLREVO_TREE_MODPROG = 2
Public Const SOLREVO_TREE_SBWPROG = 3
Public Const SOLREVO_TREE_MBWPROG = 4
Public Const SOLREVO_TREE_STAPROG = 5
Public Const SOLREVO_TREE_FTBPROG = 6
Public Const SOLREVO_TREE_FM_PROG = 7
Public Const SOLREVO_TREE_ELM_PROG = 8
Public Const SOLREVO_TREE_GAMMARAY = 9
Public Const SOLREVO_TREE_UTILPROG = 10



Public Const cWRITE = 31
Public Const cWRITELN = 32

Public Const cLINE = 40
Public Const cCIRCLE = 41
Public Const cARC = 42
Public Const cARCDD = 44

Public Const cCIRCLEDD = 45

Public Const cBEGIN = 51
Public Const cEND = 52

Public Const cANGLE = 310
Public Const cDISTANCE = 311
Public Const cPOLAR = 312
Public Const cSAVE_FSM = 313
Public Const cRESTORE_FSM = 314
Public Const cRedraw = 328
Public Const cGetPoint = 329
Public Const cGETINPUTFAK = 330
Public Const cDEFAULT_COMMAND = 331
Public Const cSELECT_COMMAND = 332
Public Const cSELECT_GETINDEX = 333

Public Const cSETCOLOR = 401
Public Const cSETLAYER = 402
Public Const cZEIGDIA = 403
Public Const cBEMASSEN = 404
Public Const cTEXTSTIL = 405
Public Const cLINIENTP = 406
Public Const cGST_HEIGHT = 407
Public Const cGST_ROTATION = 408
Public Const cGST_COLOR = 409
Public Const cTEXT = 410
Public Const cGSL_WEIGHT = 411
Public Const cGSL_TYPE = 412
Public Const cDIM_FACTOR = 413
Public Const cGST_WEIGHT = 414
Public Const cINSERT = 417
Public Const cPROJECT = 418
Public Const cGST_JUSTIFY = 419
Public Const cINSERT_3D = 422
Public Const cANGLE_3D = 423
Public Const cDISTANCE_DD = 424
Public Const cDELETE_LINK = 434
Public Const cCALC_AREA = 435
Public Const cGST_TEXTFAK = 436


Public Const cSTABMOD = 601
Public Const cSTABGEO = 602
Public Const cBWFORM = 603
Public Const cSBWECKE = 604
Public Const cSBWPLBIEGE = 605
Public Const cSBWLISTE = 606
Public Const cSBW_SINGLEPLACE = 607
Public Const cSBW_STATIK = 608
Public Const cSBW_STABEINZ = 609

Public Const cMATTMOD = 701
Public Const cMATTGEO = 702
Public Const cMATTYP = 703
Public Const cMBWPOLY = 704
Public Const cMBWBIEGEVOR = 705
Public Const cMBWPLBIEGE = 706
Public Const cMBWLISTE = 707
Public Const cMBWSETFORM = 708

Public Const cTRANSLATE_TEXT = 951
Public Const cSKIPBLANK_TEXT = 952
Public Const cGET_VIEWROT = 953
Public Const cRUN_ART_COMMAND = 954
Public Const cDELETE_FILE = 955
Public Const cGRAPHIC_GROUP = 956


End Class


''' <summary>
''' One request and reply record for DoCommand. Its fields are passed to wps in exactly the order
''' they are declared here, so the positions must stay in step with that call. Replies are read back
''' from the same fields, as DrwPath does with StringValue1. Values left from an earlier command are
''' sent again unless the caller overwrites them.
''' </summary>
Public Class wpsData
    Public action As Integer
    Public prognr As Integer
    Public anzStr As Integer

    Public IntValue1 As Integer
    Public IntValue2 As Integer
    Public IntValue3 As Integer
    Public IntValue4 As Integer
    Public IntValue5 As Integer
    Public IntValue6 As Integer


    Public DoubleValue1 As Double
    Public DoubleValue2 As Double
    Public DoubleValue3 As Double
    Public DoubleValue4 As Double
    Public DoubleValue5 As Double
    Public DoubleValue6 As Double
    Public DoubleValue7 As Double
    Public DoubleValue8 As Double
    Public DoubleValue9 As Double
    Public DoubleValue10 As Double
    Public DoubleValue11 As Double
    Public DoubleValue12 As Double
    Public DoubleValue13 As Double
    Public DoubleValue14 As Double
    Public DoubleValue15 As Double
    Public DoubleValue16 As Double
    Public DoubleValue17 As Double
    Public DoubleValue18 As Double
    
    Public StringValue1 As String
    Public StringValue2 As String
    Public StringValue3 As String
    Public StringValue4 As String
    

End Class
Namespace solrevoWpsComIf
Public Class WpsConnector
    ''' <summary>
    ''' The instance that DoCommand talks to. Init points it at one of m_IfCom1 to m_IfCom3.
    ''' </summary>
    Private m_IfCom As Object
    Dim m_IfCom1 As Object
    Dim m_IfCom2 As Object
    Dim m_IfCom3 As Object
    Public m_data As wpsData
    Private Declare Function GetRunningObjectTable Lib "ole32.dll" (ByVal reserved As Integer, ByRef pprot As System.Runtime.InteropServices.ComTypes.IRunningObjectTable) As Integer
    Private Declare Function CreateBindCtx Lib "ole32.dll" (ByVal reserved As Integer, ByRef ppbc As System.Runtime.InteropServices.ComTypes.IBindCtx) As Integer
    Private Declare Function ProgIDFromCLSID Lib "ole32.dll" _
        (<System.Runtime.InteropServices.In()> ByRef clsid As System.Guid, _
         <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.LPWStr)> _
        ByRef lplpszProgID As String) As Integer

    ''' <summary>
    ''' Walks the COM running object table and returns the first registered object whose moniker
    ''' display name contains the fixed GUID text. It also stores that object in m_IfCom. It returns
    ''' Nothing on a failed HRESULT or an exception, and a boxed 0 when no entry matches.
    ''' </summary>
    Private Function GetRunningCOMObjectNames() As Object
        Dim _runningObjectTable As System.Runtime.InteropServices.ComTypes.IRunningObjectTable = Nothing
        Dim _enumMoniker As System.Runtime.InteropServices.ComTypes.IEnumMoniker = Nothing
        Try
            Dim hresult As Integer = GetRunningObjectTable(0, _runningObjectTable)

            ' An HRESULT of 0 means success; any other value ends the search before the table is
            ' used.
            If hresult <> 0 OrElse _runningObjectTable Is Nothing Then Return Nothing

            'Get enumerator for moniker
            _runningObjectTable.EnumRunning(_enumMoniker)
            _enumMoniker.Reset()

            Dim currMonikerList(0) As System.Runtime.InteropServices.ComTypes.IMoniker
            Dim _pointerNumFetched As IntPtr = IntPtr.Zero
            ' Fetches one moniker at a time; Next returns 0 only while it delivered one, so the
            ' loop ends when the table is exhausted.
            While _enumMoniker.Next(1, currMonikerList, _pointerNumFetched) = 0

                Dim bindctx As System.Runtime.InteropServices.ComTypes.IBindCtx = Nothing
                CreateBindCtx(0, bindctx)

                Dim name As String = ""
                currMonikerList(0).GetDisplayName(bindctx, Nothing, name)
                ' Uppercasing lets the display name match the uppercase GUID text whatever case
                ' the registration used.
                name = name.ToUpper
                If name.Length > 2 Then
                    If name.Contains("974E7091-D2F8-4D1E-A2BE-F1630FA4EEA1") Then
                        '{974E7091-D2F8-4D1E-A2BE-F1630FA4EEA1}
                        Dim appobj As Object = Nothing
                        Dim progId As Object = Nothing
                        _runningObjectTable.GetObject(currMonikerList(0), appobj)

                        ' On a match this also primes m_data, leaving action at cGetPoint and
                        ' DoubleValue5 raised by one. Nothing is sent to the server until
                        ' DoCommand is called. This needs m_data from Init; without it the access
                        ' throws and the Catch returns Nothing.
                        m_IfCom = appobj
                        m_data.action = WPSCONST.cGetPoint
                        m_data.DoubleValue5 += 1
                        Return appobj
                    End If
                End If

            End While

            'if didn't find correct ROT entry, no process is running
            Return 0

        Catch ex As Exception
            Return Nothing
        Finally
            ' The table and the enumerator are released on every exit path, including the early
            ' Return of a found object.
            If _runningObjectTable IsNot Nothing Then
                System.Runtime.InteropServices.Marshal.ReleaseComObject(_runningObjectTable)
            End If
            If _enumMoniker IsNot Nothing Then
                System.Runtime.InteropServices.Marshal.ReleaseComObject(_enumMoniker)
            End If
        End Try

    End Function
    ''' <summary>
    ''' Asks the instance held in m_IfCom for two strings with cPROJECT and joins them into the
    ''' label for the chooser buttons. It returns an empty string if a request fails.
    ''' </summary>
    Private Function DrwPath() As String
        Dim Result As String = ""
        Try
            ' prognr, action and anzStr are set once and serve both requests below; only
            ' StringValue1 changes between them.
            m_data.prognr = 0
            m_data.action = WPSCONST.cPROJECT
            m_data.anzStr = 1

            m_data.StringValue1 = "ZEICHNDIR"
            If DoCommand() = -1 Then Return ""
            Result = m_data.StringValue1

            ' The first reply overwrote StringValue1, so the request text must be put back before
            ' the second call.
            m_data.StringValue1 = "ZEICHNUNG"
            If DoCommand() = -1 Then Return ""
            ' For example, "C:\Dwg" and "A" give "C:\Dwg\A".
            Result = Result & "\" & m_data.StringValue1

        Catch ex As Exception

        End Try
        ' An exception in either request leaves whatever was gathered so far, so a label can be
        ' just the first string.
        Return Result
    End Function
   
    ''' <summary>
    ''' Returns False only when none of the three ProgIDs could be created. Every other path returns
    ''' True, including one where the dialog or a message raised an exception.
    ''' </summary>
    Public Function Init() As Boolean
        m_data = New wpsData

        m_data.StringValue1 = ""
        m_data.StringValue2 = ""
        m_data.StringValue3 = ""
        m_data.StringValue4 = ""

        Dim t1 As Integer
        Dim t2 As Integer
        Dim t3 As Integer
        Dim ts1 As String = ""
        Dim ts2 As String = ""
        Dim ts3 As String = ""
        t1 = 0
        t2 = 0
        t3 = 0
        Dim anzahl As Integer = 0
        Try
            ' CreateObject throws when no instance answers to this ProgID, and the Catch
            ' then marks this instance as absent.
            m_IfCom1 = CreateObject("DortetorSolrevo.Application1")

            ' m_IfCom is switched before DrwPath, because DoCommand always talks to m_IfCom. After
            ' the three attempts it therefore holds the last instance that was created.
            m_IfCom = m_IfCom1
            ts1 = DrwPath()
            ' t1 to t3 mark Application1 to 3, and Button1 to 3 show ts1 to ts3.
            t1 = 1
        Catch ex As Exception
            ' An instance counts as present even when DrwPath returned an empty string, since
            ' DrwPath swallows its own failures.
            t1 = 0
        End Try

        Try
            m_IfCom2 = CreateObject("DortetorSolrevo.Application2")
            m_IfCom = m_IfCom2
            ts2 = DrwPath()
            t2 = 1
        Catch ex As Exception
            t2 = 0
        End Try

        Try
            m_IfCom3 = CreateObject("DortetorSolrevo.Application3")
            m_IfCom = m_IfCom3
            ts3 = DrwPath()
            t3 = 1
        Catch ex As Exception
            t3 = 0

        End Try

        Try
            If t1 = 0 And t2 = 0 And t3 = 0 Then
                MsgBox("NO dortetor CAD Server running")
                Return False
            End If
            If t1 = 1 Then anzahl = anzahl + 1
            If t2 = 1 Then anzahl = anzahl + 1
            If t3 = 1 Then anzahl = anzahl + 1


            ' With exactly one instance there is no dialog. For example, if only Application2
            ' answers, anzahl is 1 and m_IfCom keeps m_IfCom2 from the assignment in its Try
            ' block.
            If anzahl > 1 Then

                Dim form As Form1 = New Form1
                If t1 = 1 Then

                    form.Button1.Text = ts1
                    form.Button1.Show()
                End If
                If t2 = 1 Then

                    form.Button2.Text = ts2
                    form.Button2.Show()
                End If
                If t3 = 1 Then

                    form.Button3.Text = ts3
                    form.Button3.Show()
                End If

                form.ShowDialog()
                ' A buttonNr other than 1, 2 or 3 leaves m_IfCom at the last created instance.
                If (form.buttonNr = 1) Then
                    m_IfCom = m_IfCom1
                End If
                If (form.buttonNr = 2) Then
                    m_IfCom = m_IfCom2
                End If
                If (form.buttonNr = 3) Then
                    m_IfCom = m_IfCom3
                End If
                form.Dispose()

            End If
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Returns the server's wps result. It returns -1 when the call throws, for example when
    ''' m_IfCom is Nothing or lacks wps, and a server reply of -1 looks the same to callers.
    ''' </summary>
    Public Function DoCommand() As Integer

        Try
            Return m_IfCom.wps(m_data.action, m_data.prognr, m_data.anzStr, _
                               m_data.IntValue1, m_data.IntValue2, m_data.IntValue3, m_data.IntValue4, m_data.IntValue5, _
                               m_data.IntValue6, m_data.DoubleValue1, m_data.DoubleValue2, m_data.DoubleValue3, m_data.DoubleValue4, _
                               m_data.DoubleValue5, m_data.DoubleValue6, m_data.DoubleValue7, m_data.DoubleValue8, m_data.DoubleValue9, _
                               m_data.DoubleValue10, m_data.DoubleValue11, m_data.DoubleValue12, m_data.DoubleValue13, m_data.DoubleValue14, _
                               m_data.DoubleValue15, m_data.DoubleValue16, m_data.DoubleValue17, m_data.DoubleValue18, _
                               m_data.StringValue1, m_data.StringValue2, m_data.StringValue3, m_data.StringValue4)

        Catch ex As Exception
            Return -1
        End Try
    End Function
End Class
End Namespace
