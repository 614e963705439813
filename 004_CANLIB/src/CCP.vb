Imports System.Threading
Imports CAN_LIB.Peak.Can.Basic
Public Class CCP
#Region " Types "
    ''' <summary>
    ''' These values are CCP resource mask bits for calibration, data acquisition and programming.
    ''' GET_SEED sends one of them in byte 2.
    ''' </summary>
    Public Enum PrivilegeLevel As Byte
        PL_CAL = &H1
        PL_DAQ = &H2
        PL_PGM = &H40
        UNLOCK = &H2
    End Enum
    Public Enum ProgrammingMode As UInt16
        NON_SYNCHRONOUS_MODE = &H1
    End Enum
    Public Class CANMsg
#Region " Types "
        Public Enum DirectionType As Integer
            RX = 0
            TX = 1
        End Enum
#End Region
#Region " Parameters "
        Public Counter As UInt32 = 0
        Public Message As New TPCANMsg
        Public Timestamp As New TPCANTimestamp
        Public Direction As DirectionType = DirectionType.RX
        Private message_displayed As Boolean = True
#End Region
#Region " Methodes "
        ''' <summary>
        ''' message_displayed stays True here, so ToString returns "" for this placeholder.
        ''' </summary>
        Public Sub New()
            MyBase.New()
            'ces des messages non valides
            'ils sont utilisés si aucun message CCP valide n'a été reçu
            message_displayed = True
        End Sub
        Public Sub New(ByVal p_msg As TPCANMsg, _
                        ByVal p_timestamp As TPCANTimestamp, _
                        ByVal p_counter As UInt32, _
                        ByVal p_direction As DirectionType)
            'Constructeur param
            Me.Message = p_msg
            Me.Timestamp = p_timestamp
            Me.Counter = p_counter
            Me.Direction = p_direction
            ' False so that ToString formats frames built from real data.
            Me.message_displayed = False
        End Sub
        Private Function TOTAL_MICROSECONDES() As ULong
            'Conversion de la valeur du timestamp
            'en microsecondes par rapport au champ de bit
            Return (Me.Timestamp.micros + (1000UL * Me.Timestamp.millis) + (4294967296000UL * Me.Timestamp.millis_overflow))
        End Function
        ''' <summary>
        ''' The / operator yields a Double, so CULng rounds rather than truncates. For example,
        ''' micros 600, millis 1500 and no overflow give 1500600 µs and 1501 ms.
        ''' </summary>
        Private Function TOTAL_MILLISECONDES() As ULong
            'Conversion de la valeur du timestamp
            'en millisescondes par rapport au champ de bit
            Return CULng((Me.Timestamp.micros + (1000UL * Me.Timestamp.millis) + (4294967296000UL * Me.Timestamp.millis_overflow)) / 1000)
        End Function
        Public Overrides Function ToString() As String
            'conversion du message CCP en chaine
            Dim msg As String = ""
            If Not Me.message_displayed Then
                msg &= String.Format("Counter= {0," & CCP.CounterMaxLen & "} ", Me.Counter)
                msg &= String.Format("millis= {0,10:d} ", TOTAL_MILLISECONDES)
                msg &= String.Format("dir= {0,2} ", Me.Direction.ToString)
                msg &= String.Format("id= {0,3} data= ", Me.Message.ID)
                For i = 0 To CInt(Me.Message.LEN) - 1 Step 1
                    ' Prints only the first LEN data bytes, in decimal, with width 2.
                    msg &= String.Format("{0,2} ", Me.Message.DATA(i))
                Next i
                Return msg
            End If
            Return ""
        End Function
#End Region
    End Class
#End Region
    'taille maxi du compteur (utilisé pour la conversion en chaine)
    Public Shared CounterMaxLen As Integer = 6
#Region " Parameters "
    'contient les id du master/slave CCP
    Private _CRO As UInt16 = 0
    Private _DTO As UInt16 = 0
    ''' <summary>
    ''' CRO is the CAN ID on which all commands are sent.
    ''' </summary>
    Public Property CRO() As UInt16
        Get
            Return _CRO
        End Get
        Set(ByVal value As UInt16)
            _CRO = value
        End Set
    End Property
    ''' <summary>
    ''' When DTO is nonzero, it is the only CAN ID accepted for replies.
    ''' </summary>
    Public Property DTO() As UInt16
        Get
            Return _DTO
        End Get
        Set(ByVal value As UInt16)
            _DTO = value
        End Set
    End Property
    'mémorise l'id du device utilisé
    Private _channel As Byte = PCANBasic.PCAN_NONEBUS
    'compteur de commande CCP
    Private ccp_cpt As UInt16 = 0
    'contient la liste des derniers message CCP reçus
    'le dernier message à l'indice 0
    Private ccp_msgs_list As New ArrayList
    Private ccp_dsply_msgs_list As New ArrayList
    ''' <summary>
    ''' Set only by a matched reply. When a command fails it still holds the previous reply, so
    ''' check the return value before reading it.
    ''' </summary>
    Private received_msg As CANMsg = Nothing
    Private last_msg As New CANMsg
    'thread de traitement des messages CAN sans attente sur reception n'est necessaire
    Private thr As Thread
    Private evt_thread_msg_ready As AutoResetEvent
    Private evt_msg_ready As AutoResetEvent
    'compteur destiné à mémorisé l'instant d'émission/reception du message CCP
    Private timestamp_cpt As UInt32 = 0
    Private read_cpt As UInt32 = 0
    Private CCP_timeout As Timeout
    'liste des identifiants a ne pas visualsier
    Private _ExtDispIdList As New List(Of UInt32)
    'codes de commande CCP
    Private Const CC_CONNECT As Byte = &H1
    Private Const CC_DISCONNECT As Byte = &H7
    Private Const CC_SET_MTA As Byte = &H2
    Private Const CC_DNLOAD As Byte = &H3
    Private Const CC_DNLOAD_6 As Byte = &H23
    Private Const CC_CLEAR_MEMORY As Byte = &H10
    Private Const CC_PROGRAM As Byte = &H18
    ''' <summary>
    ''' PROGRAM_6 uses this code and carries six data bytes with no size byte.
    ''' </summary>
    Private Const CC_PROGRAM_6 As Byte = &H22
    Private Const CC_UPLOAD As Byte = &H4
    Private Const CC_EXCHANGE_ID As Byte = &H17
    Private Const CC_SHORT_UP As Byte = &HF
    Private Const CC_GET_SEED As Byte = &H12
    Private Const CC_UNLOCK As Byte = &H13
    Public Property ExcludedIds() As List(Of UInt32)
        Get
            Return Me._ExtDispIdList
        End Get
        Set(ByVal value As List(Of UInt32))
            Me._ExtDispIdList = value
        End Set
    End Property
    Public Property ReadCounter() As UInt32
        Get
            Return Me.read_cpt
        End Get
        Set(ByVal value As UInt32)
            Me.read_cpt = value
        End Set
    End Property
    Public ReadOnly Property ReceivedMsg() As CANMsg
        Get
            Return Me.received_msg
        End Get
    End Property
    Public Function LastMsg() As CANMsg
        SyncLock Me.last_msg
            Return Me.last_msg
        End SyncLock
    End Function
    Public Function ProcessMsgList() As CANMsg()
        SyncLock Me.ccp_msgs_list.SyncRoot
            ' The copy is taken under the lock so callers can iterate while the reader thread
            ' keeps adding. An empty list yields an empty array (upper bound -1).
            Dim ccp_msgs(Me.ccp_msgs_list.Count - 1) As CANMsg
            Me.ccp_msgs_list.CopyTo(ccp_msgs, 0)
            Return ccp_msgs
        End SyncLock
    End Function
    Public Function GetLastProcessMsg(ByVal id As UInt32) As CANMsg
        Dim ccp_msgs As CANMsg() = Me.ProcessMsgList
        ' Scans from the end so the newest frame with that ID is returned. Returns Nothing when
        ' none is found, including after ANALYSIS_MSG_LIST has cleared the list.
        For indice As Integer = ccp_msgs.Length - 1 To 0 Step -1
            If ccp_msgs(indice).Message.ID = id Then
                Return ccp_msgs(indice)
            End If
        Next indice
        Return Nothing
    End Function
    Public Function DisplayMsgList() As CANMsg()
        SyncLock Me.ccp_dsply_msgs_list.SyncRoot
            Dim ccp_msgs(Me.ccp_dsply_msgs_list.Count - 1) As CANMsg
            Me.ccp_dsply_msgs_list.CopyTo(ccp_msgs, 0)
            ' Reading the display list drains it, so each frame is returned once.
            Me.ccp_dsply_msgs_list.Clear()
            Return ccp_msgs
        End SyncLock
    End Function
    'buffer contenant les arguments du bloc CCP
    Private ccp_arg_block As Byte() = {0, 0, 0, 0, 0, 0, 0, 0}
#End Region
#Region " Constructor "
    Public Sub New(ByVal channel As Byte)
        MyBase.New()
        _channel = channel
        evt_thread_msg_ready = New AutoResetEvent(False)
        evt_msg_ready = New AutoResetEvent(False)
        SETUP_THREAD()
        CCP_timeout = New Timeout(evt_msg_ready)
    End Sub
#End Region
#Region " Destructor "
    Public Sub Dispose()
        If Not thr Is Nothing Then
            ' Abort ends the thread, which is blocked in WaitOne. Join then waits until it has
            ' stopped before the reference is dropped.
            thr.Abort()
            thr.Join()
            thr = Nothing
        End If
        CCP_timeout.Kill()
    End Sub
#End Region
#Region " Methodes "
#Region "Thread"
    Private Function SETUP_THREAD() As Boolean
        thr = New Thread(AddressOf THREAD_HANDL_MSG)
        'mise en place en arriere plan
        thr.IsBackground = True
        ' IsBackground is set before Start, so this thread never keeps the process alive. The
        ' receive event is registered after the thread starts; the thread blocks on it until the
        ' driver begins signalling.
        thr.Start()
        'handle de l'evenement de reception
        Dim param As UInt64 = CULng(evt_thread_msg_ready.SafeWaitHandle.DangerousGetHandle.ToInt64)
        'mise en place de l'evenement de reception
        If PCANBasic.SetValue(_channel, CType(TPCANParameter.PCAN_RECEIVE_EVENT, TPCANParameter), param, System.Runtime.InteropServices.Marshal.SizeOf(param)) <> TPCANStatus.PCAN_ERROR_OK Then
            'erreur depuis le driver API PCAN
            Return False
        End If
        Return True
    End Function
    Private Sub THREAD_HANDL_MSG()
        'gestion des messages CAN
        Dim read_msg As TPCANMsg = Nothing 'contient le message
        Dim read_timestamp As TPCANTimestamp = Nothing
        Dim st_error As TPCANStatus
        While True
            'attente qu'un evenement de reception soit émis
            If evt_thread_msg_ready.WaitOne() Then
                ' fin_lecture turns True when the queue is empty or the status has one of the bits
                ' UNKNOWN, ILLHANDLE, ILLPARAMVAL or ILLPARAMTYPE. A successful read keeps the loop
                ' reading.
                Dim fin_lecture As Boolean = False
                'tant qu'un message CAN peut être lu
                While Not fin_lecture
                    'récupére le message depuis le matériel
                    st_error = PCANBasic.Read(Me._channel, read_msg, read_timestamp)
                    'traitement du message
                    If (st_error = TPCANStatus.PCAN_ERROR_OK) Then
                        'convertion en message CCP
                        Dim ccp_msg As New CANMsg(read_msg, read_timestamp, read_cpt, CANMsg.DirectionType.RX)
                        ' read_cpt counts up to CCP_COUNTER_THRESHOLD + 1 and then restarts at 0.
                        If Me.read_cpt <= CCPTypeConst.CCP_COUNTER_THRESHOLD Then
                            'mise a jour du cpt  de temps
                            Me.read_cpt += &H1UI
                        Else
                            'la valeur maximum du compteur est atteinte
                            'on repart pour un nouveau cycle de comptage
                            Me.read_cpt = 0UI
                        End If
                        SyncLock Me.ccp_msgs_list.SyncRoot
                            'ajout de a la liste après vérification de la taille de la liste
                            While Me.ccp_msgs_list.Count >= CCPTypeConst.CCP_MAX_PROCESS_MSG_NUMBER
                                Me.ccp_msgs_list.RemoveAt(0)
                            End While
                            Me.ccp_msgs_list.Add(ccp_msg)
                        End SyncLock
                        SyncLock Me.ccp_dsply_msgs_list.SyncRoot
                            ' Excluded IDs are filtered from the display list only. They still
                            ' reach the process list and can match a reply.
                            If Me._ExtDispIdList.IndexOf(ccp_msg.Message.ID) = -1 Then
                                'vérification de la taille de la liste avant l'opération d'ajout
                                While Me.ccp_dsply_msgs_list.Count >= CCPTypeConst.CCP_MAX_DISPLAY_MSG_NUMBER
                                    Me.ccp_dsply_msgs_list.RemoveAt(0)
                                End While
                                Me.ccp_dsply_msgs_list.Add(ccp_msg)
                            End If
                        End SyncLock
                        SyncLock Me.last_msg
                            'copie du dernier message les autres threads peuvent ensuite 
                            'utiliser cette copie.
                            Me.last_msg = ccp_msg
                        End SyncLock
                        'levée de l'evenement de msg prêt aprés avoir mit à jour
                        'les variables de messages
                        Me.evt_msg_ready.Set()
                    End If
                    'faire une analyse sur le code de retour
                    If (st_error And _
                            (TPCANStatus.PCAN_ERROR_QRCVEMPTY Or _
                             TPCANStatus.PCAN_ERROR_UNKNOWN Or _
                             TPCANStatus.PCAN_ERROR_ILLHANDLE Or _
                             TPCANStatus.PCAN_ERROR_ILLPARAMVAL Or _
                             TPCANStatus.PCAN_ERROR_ILLPARAMTYPE)) <> 0 Then
                        'une des erreurs citées si dessus
                        fin_lecture = True
                    End If
                End While
            End If
        End While
    End Sub
#End Region
#Region " Communication "
#Region "ACK"
    Public Function ReadStationId() As String
        'lecture de l'identifiant de la station CCP
        Dim sid As String = ""
        If Me.EXCHANGE_ID() Then
            'lecture des octets utiles
            Dim reply_msg As CANMsg = Me.ReceivedMsg
            ' The EXCHANGE_ID reply gives the length of the station ID in byte 3.
            Dim reply_data_len As Byte = reply_msg.Message.DATA(3)
            Dim reply_code As Byte = reply_msg.Message.DATA(5)
            Dim reply_err_code As Byte = reply_msg.Message.DATA(6)
            'traite la réponse
            While reply_data_len > 0
                'Recupère le minimum parmi la taille max d'un message et le nombre d'octets restants
                Dim reply_data_cpt As Byte = reply_data_len
                ' UPLOAD replies carry data in bytes 3 to 7, so at most 5 bytes come per request.
                ' For example, a length of 12 is read as 5, 5 and 2.
                If reply_data_cpt > 5 Then
                    reply_data_cpt = 5
                End If
                ' Each UPLOAD continues from where the slave's transfer address was left, so the
                ' chunks arrive in order. Any failed chunk discards the partial ID and returns "".
                If Not Me.UPLOAD(reply_data_cpt) Then
                    Return ""
                End If
                reply_msg = Me.ReceivedMsg
                'supprime les octets déjà lus
                reply_data_len -= reply_data_cpt
                Dim max_rd_cpt As Integer = reply_data_cpt - 1
                For byte_indice As Integer = 0 To max_rd_cpt Step 1
                    ' Each byte becomes one character through Chr.
                    sid &= Chr(CInt(reply_msg.Message.DATA(byte_indice + 3)))
                Next byte_indice
            End While
        End If
        ' Returns "" when EXCHANGE_ID fails or reports a length of 0.
        Return sid
    End Function

    Public Function CONNECT(ByVal p_station_id As UInt16, Optional ByVal p_timeout As UInt16 = 100) As Boolean
        INCREMENT_COUNTER()
        'code de commande
        ccp_arg_block(0) = CC_CONNECT
        'compteur de commande
        ccp_arg_block(1) = CType((ccp_cpt And &HFF), Byte)
        ' The station address goes low byte first into bytes 2 and 3. For example, station &H0102
        ' gives bytes &H02, &H01.
        ccp_arg_block(2) = CType((p_station_id And &HFF), Byte)
        ccp_arg_block(3) = CType(p_station_id >> 8, Byte)
        ccp_arg_block(4) = 0
        ccp_arg_block(5) = 0
        ccp_arg_block(6) = 0
        ccp_arg_block(7) = 0
        If SEND_MSG(Me._CRO, 8, False, False, Me.ccp_arg_block) <> TPCANStatus.PCAN_ERROR_OK Then
            'erreur de send
            Return False
        End If
        Return ANALYSIS_MSG_LIST(Me.ccp_arg_block, p_timeout)
    End Function
    Public Function DISCONNECT(ByVal p_station_id As UInt16, Optional ByVal p_timeout As UInt16 = 100) As Boolean
        INCREMENT_COUNTER()
        'code de commande
        ccp_arg_block(0) = CC_DISCONNECT
        'compteur de commande
        ccp_arg_block(1) = CType((ccp_cpt And &HFF), Byte)
        ' Byte 2 set to 1 ends the session rather than disconnecting temporarily. Byte 3 is
        ' reserved, and the station address follows low byte first in bytes 4 and 5.
        ccp_arg_block(2) = 1
        ccp_arg_block(3) = 0
        ccp_arg_block(4) = CType((p_station_id And &HFF), Byte)
        ccp_arg_block(5) = CType(p_station_id >> 8, Byte)
        ccp_arg_block(6) = 0
        ccp_arg_block(7) = 0
        If SEND_MSG(Me._CRO, 8, False, False, Me.ccp_arg_block) <> TPCANStatus.PCAN_ERROR_OK Then
            'erreur de send
            Return False
        End If
        'attend l'acquitement, une erreur de timeout doit être levée par le programme pendant l'analyse
        Return ANALYSIS_MSG_LIST(Me.ccp_arg_block, p_timeout)
    End Function
    Public Function SET_MTA(ByVal p_addr As UInt32, Optional ByVal lsb_first As Boolean = False) As Boolean
        INCREMENT_COUNTER()
        'code de commande
        ccp_arg_block(0) = CC_SET_MTA
        'compteur de commande
        ccp_arg_block(1) = CType((ccp_cpt And &HFF), Byte)
        ' Byte 2 selects MTA number 0 and byte 3 is the address extension; both are fixed here.
        ccp_arg_block(2) = 0
        ccp_arg_block(3) = 0
        ' The default order is most significant byte first: &H12345678 gives 12 34 56 78 in bytes
        ' 4 to 7. lsb_first reverses it.
        If Not lsb_first Then
            ccp_arg_block(4) = CType(((p_addr >> 24) And &HFF), Byte)
            ccp_arg_block(5) = CType(((p_addr >> 16) And &HFF), Byte)
            ccp_arg_block(6) = CType(((p_addr >> 8) And &HFF), Byte)
            ccp_arg_block(7) = CType(((p_addr >> 0) And &HFF), Byte)
        Else
            'little endian
            ccp_arg_block(4) = CType(((p_addr >> 0) And &HFF), Byte)
            ccp_arg_block(5) = CType(((p_addr >> 8) And &HFF), Byte)
            ccp_arg_block(6) = CType(((p_addr >> 16) And &HFF), Byte)
            ccp_arg_block(7) = CType(((p_addr >> 24) And &HFF), Byte)
        End If
        If SEND_MSG(Me._CRO, 8, False, False, Me.ccp_arg_block) <> TPCANStatus.PCAN_ERROR_OK Then
            'erreur de send
            Return False
        End If
        'attend l'acquitement, annalyse de la liste de messages reçu
        Return ANALYSIS_MSG_LIST(Me.ccp_arg_block, CCPTypeConst.CCP_MSG_TIMEOUT)
    End Function
    Public Function CLEAR_MEMORY(ByVal p_size As UInt32, Optional ByVal p_timeout As UInt16 = 100, Optional ByVal lsb_first As Boolean = False) As Boolean
        INCREMENT_COUNTER()
        'code de commande
        ccp_arg_block(0) = CC_CLEAR_MEMORY
        'compteur de commande
        ccp_arg_block(1) = CType((ccp_cpt And &HFF), Byte)
        ' The 32-bit size fills bytes 2 to 5, most significant byte first unless lsb_first is set.
        If Not lsb_first Then
            ccp_arg_block(2) = CType(((p_size >> 24) And &HFF), Byte)
            ccp_arg_block(3) = CType(((p_size >> 16) And &HFF), Byte)
            ccp_arg_block(4) = CType(((p_size >> 8) And &HFF), Byte)
            ccp_arg_block(5) = CType(((p_size >> 0) And &HFF), Byte)
        Else
            ccp_arg_block(2) = CType(((p_size >> 0) And &HFF), Byte)
            ccp_arg_block(3) = CType(((p_size >> 8) And &HFF), Byte)
            ccp_arg_block(4) = CType(((p_size >> 16) And &HFF), Byte)
            ccp_arg_block(5) = CType(((p_size >> 24) And &HFF), Byte)
        End If
        ccp_arg_block(6) = 0
        ccp_arg_block(7) = 0
        If SEND_MSG(Me._CRO, 8, False, False, Me.ccp_arg_block) <> TPCANStatus.PCAN_ERROR_OK Then
            'erreur de send
            Return False
        End If
        Return ANALYSIS_MSG_LIST(Me.ccp_arg_block, p_timeout)
    End Function
    Public Function PROGRAM(ByVal p_data As Byte(), ByVal p_size As Byte) As Boolean
        INCREMENT_COUNTER()
        'code de commande
        ccp_arg_block(0) = CC_PROGRAM
        'compteur de commande
        ccp_arg_block(1) = CType((ccp_cpt And &HFF), Byte)
        'taille des données
        ccp_arg_block(2) = p_size
        ' Data goes in bytes 3 to 7, so p_size must be 0 to 5 and p_data must hold at least p_size
        ' bytes. A larger size runs past the 8-byte block.
        Dim i As Integer
        For i = 0 To CInt(p_size) - 1 Step 1
            ccp_arg_block(3 + i) = p_data(i)
        Next i
        'le reste a 0
        Dim j As Integer = p_size
        ' Zeroes bytes 3 + p_size through 7. For example, p_size 2 clears bytes 5, 6 and 7.
        While j <= 4
            ccp_arg_block(3 + j) = 0
            j += 1
        End While
        If SEND_MSG(Me._CRO, 8, False, False, Me.ccp_arg_block) <> TPCANStatus.PCAN_ERROR_OK Then
            'erreur de send
            Return False
        End If
        Return ANALYSIS_MSG_LIST(Me.ccp_arg_block, CCPTypeConst.CCP_MSG_TIMEOUT)
    End Function
    Public Function DOWNLOAD(ByVal p_data As Byte(), ByVal p_size As Byte) As Boolean
        INCREMENT_COUNTER()
        'code de commande
        ccp_arg_block(0) = CC_DNLOAD
        'compteur de commande
        ccp_arg_block(1) = CType((ccp_cpt And &HFF), Byte)
        'taille des données
        ccp_arg_block(2) = p_size
        ' Same layout and size limit as PROGRAM: p_size 0 to 5, with data in bytes 3 to 7.
        Dim i As Integer
        For i = 0 To CInt(p_size) - 1 Step 1
            ccp_arg_block(3 + i) = p_data(i)
        Next i
        'le reste a 0
        Dim j As Integer = p_size
        While j <= 4
            ccp_arg_block(3 + j) = 0
            j += 1
        End While
        If SEND_MSG(Me._CRO, 8, False, False, Me.ccp_arg_block) <> TPCANStatus.PCAN_ERROR_OK Then
            'erreur de send
            Return False
        End If
        Return ANALYSIS_MSG_LIST(Me.ccp_arg_block, CCPTypeConst.SELECT_CONFLICT_MSG_NUMBER)
    End Function
    Public Function PROGRAM_6(ByVal p_data As Byte(), ByVal p_size As Byte) As Boolean
        INCREMENT_COUNTER()
        'code de commande
        ccp_arg_block(0) = CC_PROGRAM_6
        'compteur de commande
        ccp_arg_block(1) = CType((ccp_cpt And &HFF), Byte)
        ' There is no size byte here. Data starts at byte 2, so p_size must be 0 to 6.
        Dim i As Integer
        For i = 0 To CInt(p_size) - 1 Step 1
            'recopie des données
            ccp_arg_block(2 + i) = p_data(i)
        Next i
        'le reste a 0
        Dim j As Integer = p_size
        ' Zeroes bytes 2 + p_size through 7.
        While j <= 5
            ccp_arg_block(2 + j) = 0
            j += 1
        End While
        If SEND_MSG(Me._CRO, 8, False, False, Me.ccp_arg_block) <> TPCANStatus.PCAN_ERROR_OK Then
            'erreur de send
            Return False
        End If
        Return ANALYSIS_MSG_LIST(Me.ccp_arg_block, CCPTypeConst.CCP_MSG_TIMEOUT)
    End Function
    Public Function UPLOAD(ByVal p_size As Byte) As Boolean
        INCREMENT_COUNTER()
        'code de commande
        ccp_arg_block(0) = CC_UPLOAD
        'compteur de commande
        ccp_arg_block(1) = CType((ccp_cpt And &HFF), Byte)
        'taille des données
        ccp_arg_block(2) = p_size
        'tout a 0
        For i As Integer = 3 To 7 Step 1
            ccp_arg_block(i) = 0
        Next i
        If SEND_MSG(Me._CRO, 8, False, False, Me.ccp_arg_block) <> TPCANStatus.PCAN_ERROR_OK Then
            'erreur de send
            Return False
        End If
        'attend la reponse d'analyse du resultat
        Return ANALYSIS_MSG_LIST(Me.ccp_arg_block, CCPTypeConst.SELECT_CONFLICT_MSG_NUMBER)
    End Function
    Public Function SHORT_UP(ByVal p_size As Byte, ByVal p_addr As UInt32, Optional ByVal lsb_first As Boolean = False) As Boolean
        INCREMENT_COUNTER()
        'code de commande
        ccp_arg_block(0) = CC_SHORT_UP
        'compteur de commande
        ccp_arg_block(1) = CType((ccp_cpt And &HFF), Byte)
        'taille des données
        ccp_arg_block(2) = p_size
        ccp_arg_block(3) = 0
        ' The address layout matches SET_MTA: bytes 4 to 7, most significant first by default.
        If Not lsb_first Then
            ccp_arg_block(4) = CType(((p_addr >> 24) And &HFF), Byte)
            ccp_arg_block(5) = CType(((p_addr >> 16) And &HFF), Byte)
            ccp_arg_block(6) = CType(((p_addr >> 8) And &HFF), Byte)
            ccp_arg_block(7) = CType(((p_addr >> 0) And &HFF), Byte)
        Else
            'little endian
            ccp_arg_block(4) = CType(((p_addr >> 0) And &HFF), Byte)
            ccp_arg_block(5) = CType(((p_addr >> 8) And &HFF), Byte)
            ccp_arg_block(6) = CType(((p_addr >> 16) And &HFF), Byte)
            ccp_arg_block(7) = CType(((p_addr >> 24) And &HFF), Byte)
        End If
        If SEND_MSG(Me._CRO, 8, False, False, Me.ccp_arg_block) <> TPCANStatus.PCAN_ERROR_OK Then
            'erreur de send
            Return False
        End If
        Return ANALYSIS_MSG_LIST(Me.ccp_arg_block, CCPTypeConst.SELECT_CONFLICT_MSG_NUMBER)
    End Function
#End Region
#Region "unique"
    Public Function EXCHANGE_ID() As Boolean
        INCREMENT_COUNTER()
        'code de commande
        ccp_arg_block(0) = CC_EXCHANGE_ID
        'compteur de commande
        ccp_arg_block(1) = CType((ccp_cpt And &HFF), Byte)
        'tout a 0
        For i As Integer = 2 To 7 Step 1
            ccp_arg_block(i) = 0
        Next i
        If SEND_MSG(Me._CRO, 8, False, False, Me.ccp_arg_block) <> TPCANStatus.PCAN_ERROR_OK Then
            'erreur de send
            Return False
        End If
        Return ANALYSIS_MSG_LIST(Me.ccp_arg_block, CCPTypeConst.SELECT_CONFLICT_MSG_NUMBER)
    End Function
    ''' <summary>
    ''' The requested level goes in byte 2. After a True return, ReceivedMsg holds the slave's
    ''' reply.
    ''' </summary>
    Public Function GET_SEED(ByVal privilege_level As PrivilegeLevel) As Boolean
        INCREMENT_COUNTER()
        'code de commande
        ccp_arg_block(0) = CC_GET_SEED
        'compteur de commande
        ccp_arg_block(1) = CType((ccp_cpt And &HFF), Byte)
        'niveau d'acces
        ccp_arg_block(2) = CType(privilege_level, Byte)
        'tout a 0
        For i As Integer = 3 To 7 Step 1
            ccp_arg_block(i) = 0
        Next i
        If SEND_MSG(Me._CRO, 8, False, False, Me.ccp_arg_block) <> TPCANStatus.PCAN_ERROR_OK Then
            'erreur de send
            Return False
        End If
        Return ANALYSIS_MSG_LIST(Me.ccp_arg_block, CCPTypeConst.SELECT_CONFLICT_MSG_NUMBER)
    End Function
    Public Function UNLOCK(ByVal p_key As Byte()) As Boolean
        INCREMENT_COUNTER()
        'code de commande
        ccp_arg_block(0) = CC_UNLOCK
        'compteur de commande
        ccp_arg_block(1) = CType((ccp_cpt And &HFF), Byte)
        'recopie de la clé
        For i As Integer = 0 To 5 Step 1
            ' Exactly six key bytes are copied into bytes 2 to 7, so p_key needs at least six
            ' elements.
            ccp_arg_block(2 + i) = p_key(i)
        Next i
        If SEND_MSG(Me._CRO, 8, False, False, Me.ccp_arg_block) <> TPCANStatus.PCAN_ERROR_OK Then
            'erreur de send
            Return False
        End If
        Return ANALYSIS_MSG_LIST(Me.ccp_arg_block, CCPTypeConst.SELECT_CONFLICT_MSG_NUMBER)
    End Function
#End Region
#End Region
#Region " Counter "
    'incremente le compteur de commande de 1
    'et le remet a 0 une fois sa valeur maximale atteinte
    Private Sub INCREMENT_COUNTER()
        ' Only the low byte of the counter goes on the bus, so replies are matched on ccp_cpt And
        ' &HFF. The counter reaches PERIODE_MASK and then restarts at 0.
        If Me.ccp_cpt < CCPConst.PERIODE_MASK Then
            Me.ccp_cpt += 1US
        Else
            Me.ccp_cpt = 0US
        End If
    End Sub
#End Region
#Region " Emission "
    Private Function SEND_MSG(ByVal id As UInt16, ByVal len As Byte, ByVal rtr As Boolean, ByVal extended As Boolean, ByVal data() As Byte) As TPCANStatus
        'émet un message sur le bus CAN matériel
        Dim new_data(7) As Byte
        Dim new_msg As New TPCANMsg With {.DATA = new_data, _
                                        .ID = id, _
                                        .LEN = len, _
                                        .MSGTYPE = IIf(rtr, TPCANMessageType.PCAN_MESSAGE_EXTENDED, TPCANMessageType.PCAN_MESSAGE_STANDARD)}
        ' Every caller passes False for rtr and extended, so frames go out as standard data frames
        ' with len bytes copied.
        If extended Then
            new_msg.MSGTYPE = new_msg.MSGTYPE Or TPCANMessageType.PCAN_MESSAGE_RTR
        Else
            'recopie des données
            For i As Integer = 0 To CInt(new_msg.LEN - 1) Step 1
                new_msg.DATA(i) = data(i)
            Next i
        End If
        'émission du message
        Dim sr As TPCANStatus = PCANBasic.Write(Me._channel, new_msg)
        'ajout du message émis a la liste d'affichage
        Dim tstamp As New TPCANTimestamp With {.micros = 0US, _
                                                .millis = 0UI, _
                                                .millis_overflow = 0US}
        ' Sent frames are logged with a zero timestamp and counter. They go to the display list
        ' without the size cap or the ExcludedIds check applied to received frames.
        Dim sent_msg As New CANMsg(new_msg, tstamp, 0UI, CANMsg.DirectionType.TX)
        SyncLock Me.ccp_dsply_msgs_list.SyncRoot
            Me.ccp_dsply_msgs_list.Add(sent_msg)
        End SyncLock
        Return sr
    End Function
#End Region
#Region " Analyse des messages de reception "
    Private Function ANALYSIS_MSG_LIST(ByVal msgs As Byte(), ByVal wait_time As UInt32) As Boolean
        'détermine si un message enregistré dans la liste corresponds à la réponse
        'au message envoyé ; ce message est alors mis à disposition
        Dim msg_indice As Integer = 0
        CCP_timeout.Start(wait_time)
        While msg_indice = 0
            ' Each wait gets the full wait_time again, so a frame that does not match restarts the
            ' wait and CCP_timeout bounds the total. A wait that sees no frame at all ends the
            ' call with False.
            If evt_msg_ready.WaitOne(CInt(wait_time)) Then
                If CCP_timeout.IsTimeout Then
                    msg_indice = -1
                Else
                    Dim search_indice As Integer = 0 'indice de parcours des valeurs de la liste de message
                    SyncLock Me.ccp_msgs_list.SyncRoot
                        While msg_indice = 0 And search_indice < Me.ccp_msgs_list.Count
                            Dim current_msg As CANMsg = Me.ccp_msgs_list(search_indice)
                            'trouve t-on un message de réponse sans erreur
                            'dont le compteur corresponds à celui de la commande
                            If current_msg.Message.DATA(0) = &HFF And _
                                current_msg.Message.DATA(1) = 0 And _
                                current_msg.Message.DATA(2) = msgs(1) Then
                                'si l'id du slave a été précisé
                                'on verifie l'identité de celui-ci avec le bus CAN.
                                If (Me._DTO = 0 OrElse current_msg.Message.ID = Me._DTO) Then
                                    'le message traité correspond à la requete
                                    msg_indice = 1
                                    'on met à disposition de l'application le dernier message qui
                                    'correspond au bon message
                                    Me.received_msg = current_msg
                                End If
                            End If
                            search_indice += 1
                        End While
                        ' The list is emptied after every scan, matched or not, so a reply seen
                        ' here can never satisfy a later command. ProcessMsgList and
                        ' GetLastProcessMsg lose these frames too.
                        Me.ccp_msgs_list.Clear()
                    End SyncLock
                End If
            Else
                msg_indice = -1
            End If
        End While
        'le message a-t-il été traité, ou un timeout est il survenu.
        Return msg_indice = 1
    End Function
#End Region
#End Region
End Class
