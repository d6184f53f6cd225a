' Reads and writes rows of the JYTZM order table in Oracle and builds the queries behind the
' order-slip and shipping-request worksheets. State lives on the instance: the connection, the
' company code, the current key, the SQL text in mstrSQL and the reader in mdrdMate. Methods that
' take no key read these fields, so callers set them first. sub初期設定 loads the system date and
' time, the monitor sequence and the lock numbers, and hands the connection to the name-master
' helper. Write methods store the key on the instance, build a statement and run it through a
' shared executor; reads put values into the SQL text as literals.
Option Strict Off
Option Explicit On

Imports clsCommDB
Imports System.Text
Imports clsSNAME          '03.02.13

Partial Public Class ClsJYTZM

    '初期設定--------------------------------------------------
    Public mobjcommDB As New mclsCommDB()                    'クラス
    ''' <summary>
    ''' Name-master helper; sub初期設定 gives it this class's connection and DB object so both run over
    ''' the same session.
    ''' </summary>
    Public mobjSNAME As New mclsSNAME                '03.02.15

    '03.02.15
    Public mcnnMate As New Oracle.DataAccess.Client.OracleConnection()     'コネクション

    ''' <summary>
    ''' Company code used in the WHERE clauses of GetCommentByUrtzm and FncJYTZM_Check; Insert,
    ''' Update and SetDELDATE overwrite it from their key.
    ''' </summary>
    Public mintKaisya As Integer
    ''' <summary>
    ''' Line number that FncJYTZM_Check always adds as a GYO filter, even when it is zero.
    ''' </summary>
    Public mintGyo As Integer        '行数
    Public mstrPGMID As String      '呼び出し元PGMID
    Public mlngJAN As Long
    Public mintM_Raed_Max As Integer
    Public mintM_udt_Max As Integer        'DBの更新を行う必要のある要素数
    Public mblnMoniter As Boolean          '初期設定
    Public mintMoniterSEQ As Integer       '初期設定
    Public mlngTANTO As Long     '119
    Public mintTNMTNO As Integer 'K32
    ''' <summary>
    ''' Current slip key; FncJYTZM_Check treats its S_DATE, TENPO and SEQ as filters only when they
    ''' are greater than zero.
    ''' </summary>
    Public mudtKey As Data_Key
    '----03.02.25----
    Public mudtM() As Data_M


    '-----追加-----
    Public mintSysDate As Integer
    Public mintSysTime As Integer

    Public mblnInsertItemGyo As Boolean = False
    Public mintTenpoFrom As Integer
    Public mintTenpoTo As Integer
    Public mintSiireFrom As Integer
    Public mintSiireTo As Integer
    Public mintBumonFrom As Integer
    Public mintBumonTo As Integer
    ''' <summary>
    ''' The defaults here and below span the full range, so an unset range filters nothing out.
    ''' </summary>
    Public mintMakerFrom As Integer = 0
    Public mintMakerTo As Integer = 999999999
    Public gintTenpo_S As Integer
    Public gintTenpo_E As Integer
    Public gintSDate_S As Integer
    Public gintSDate_E As Integer
    Public gintDenp_S As Integer
    Public gintDenp_E As Integer

    Public gintHDATE As Integer
    Public gintHADENP As Integer
    Public gintHAGYO As Integer

    Public mlngKyakuFrom As Long
    Public mlngKyakuTo As Long
    Public mlngJanFrom As Long
    Public mlngJanTo As Long
    Public mlngCcdFrom As Long
    Public mlngCcdTo As Long

    Public mIntBkkubnFrom As Integer
    Public mIntBkkubnTo As Integer
    Public gintSiire As Integer = 0
    Public glngSYOHN As Long

    Public mintSDateFrom As Integer = 0
    Public mintSDateTo As Integer = 99999999
    Public mintDenpFrom As Integer = 0
    Public mintDenpTo As Integer = 99999999
    Public mblnUnconditionalF1405MK As Boolean = False

    Public glngKmf_S As Long
    Public glngKmf_E As Long
    Public glngSyohn_S As Long
    Public glngSyohn_E As Long
    Public gintKubn_S As Long   '伝票_区分
    Public gintKubn_E As Long    'gintKubn_S

    ''' <summary>
    ''' SQL text shared between the statement builders and the executors; each method overwrites it,
    ''' so it only holds the last statement built.
    ''' </summary>
    Private mstrSQL As String
    ''' <summary>
    ''' Reader shared by the reading methods, each of which closes it after reading.
    ''' </summary>
    Private mdrdMate As Oracle.DataAccess.Client.OracleDataReader
    Private mcmdMate As New Oracle.DataAccess.Client.OracleCommand()
    ''' <summary>
    ''' Transaction that GetYoyakuKosu attaches to its command; it may be Nothing, in which case
    ''' that command runs outside a transaction.
    ''' </summary>
    Public mtrnOracle As Oracle.DataAccess.Client.OracleTransaction
    Private mintIns_Co As Integer
    Private mintUpd_Co As Integer
    Private mintDel_Co As Integer
    Private mintLast_GYO As Integer
    Public mintMax As Integer
    ''' <summary>
    ''' Fixed array of 10000 entries, indices 0 to 9999.
    ''' </summary>
    Private mintudtGyo(9999) As Integer
    Private mintMATE As Integer
    Private mintZaikoUp As Integer
    Private gintini会社 As Integer
    Private mintSyohnTenpoLock As Integer
    Private mblnSendFlag As Boolean
    Private mintTENPO_TanaDate As Integer
    Public mintSyohnTenpoLock_Zaiko As Integer
    Public mblnFlag1 As Boolean
    Public mblnFlag2 As Boolean
    Public mblnFlag3 As Boolean
    Private Const C_PGMID As String = "clsJYTZM"

    '初期化メソッド
    Public Sub sub初期設定()

        '03.02.13
        'Mateの初期化
        mintMATE = mobjcommDB.Xml初期設定.XmlMATE
        'システム時刻取得
        mobjcommDB.pfcGetSysdate()      '処理日付取得
        ' Date and time are copied from mobjcommDB right after pfcGetSysdate, so they hold that
        ' call's values.
        mintSysDate = mobjcommDB.mintSYSDATE
        mintSysTime = mobjcommDB.mintSYSDATE_Time

        '03.02.15
        'コネクションを渡す
        mobjSNAME.mcnnMate = Me.mcnnMate
        ' Sharing the connection lets the name lookup below run on the same session.
        mobjSNAME.mobjcommDB = mobjcommDB

        gintini会社 = mobjcommDB.Xml初期設定.Xml会社

        'モニター通番取得
        mobjcommDB.pfcGetUritzSEQ_888()
        ' The monitor sequence is read from mobjcommDB right after the call that fills it.
        mintMoniterSEQ = mobjcommDB.mintUritzSEQ_888

        'カウンター
        mintIns_Co = 0
        mintUpd_Co = 0
        mintDel_Co = 0

        '商品店舗クリックチェックロック番号の取得
        mintSyohnTenpoLock = 0
        ' Both lock numbers default to zero, so they stay zero if the name lookup below fails or
        ' finds nothing.
        mintSyohnTenpoLock_Zaiko = 0
        ' Slot 0 of the helper's array is loaded with company, main code and sub code as the
        ' lookup key before fncその他名_get runs.
        With mobjSNAME
            .mudtSNAME(0).mintKAISYA = gintini会社
            .mudtSNAME(0).mintMAIN = 999
            .mudtSNAME(0).mlngSUB = 40  '2003.11.04

            '商品店舗クリックチェックロック番号の取得
            If .fncその他名_get = True Then
                ' With Option Strict Off, the decimal VALUE1 and VALUE2 are converted to Integer
                ' implicitly.
                mintSyohnTenpoLock = .mudtSNAME(0).mdecVALUE1
                '2004.11.12
                mintSyohnTenpoLock_Zaiko = .mudtSNAME(0).mdecVALUE2
            End If

        End With
    End Sub


    ''' <summary>
    ''' ReDim without Preserve drops every element, leaving only index 0, which is then reset field
    ''' by field. String fields get empty strings rather than being left as Nothing.
    ''' </summary>
    Private Sub Sub受注_Clear_All()

        ReDim mudtM(0)
        With mudtM(0)
            .intLine = 0
            .intKUBN = 0
            .intMKUBN = 0                   '-0504-
            .lngKYAKU = 0
            .lngCCD = 0
            .intDDATE = 0
            .lngDENP = 0
            .intGYO = 0
            .intBGYO = 0
            .lngTANTO = 0
            .intSIIRE = 0
            .intMAKER = 0
            .intBUMON = 0
            .intKYKSU = 0
            .lngJAN = 0
            .intMIX = 0
            .intITAK = 0
            .intTOKUBAI = 0
            .intTAXKUBN = 0
            .decKOSU = 0
            .decDKIN = 0
            .decDKINS = 0
            .decUKIN = 0
            .decUKINS = 0
            .decURKIN = 0
            .decURKINS = 0
            .decDKEI = 0
            .decDKEIS = 0
            .decUKEI = 0
            .decUKEIS = 0
            .decURKEN = 0
            .decURKES = 0
            .intNKUBN = 0
            .decNEBK = 0
            .decNEBKS = 0
            .decSKEIANBN = 0
            .decMIXANBN = 0
            .decTAXANBN = 0
            .intKYKSO = 0
            .intKYKSO1 = 0
            .intUTIME = 0
            .intZKOSIN = 0
            '---------121----------
            .strHINBAN = ""      'K33
            .intCOLONO = 0
            .intSIZENO = 0
            .intKISETU = 0
            .strCOLONAME = ""
            .strSIZENAME = ""
            .intSENDFLAG = 0
            .intKAKFLAG = 0
            .intENDFLAG = 0
            .intUDATE = 0
            .intHDATE = 0
            .intEDATE = 0
            ' ADD 2008.06.206 ------------- START
            .decRITU = 0
            .intHADENP = 0
            .intHAGYO = 0
            .decNOKOSU = 0
            .intNODATE = 0
            .decDEKOSU = 0
            .intDEDATE = 0
            .intNCSVDATE = 0
            .intDCSVDATE = 0
            .lngSONOTA1 = 0
            .lngSONOTA2 = 0
            .intVDATE = 0
            ' ADD 2008.06.206 ------------- END
            .strMEMO = ""                       '(2003.12.17)
            .strCOMMENT1 = String.Empty         '(2019.7)
            .strCOMMENT2 = String.Empty         '(2019.7)
            .strCOMMENT3 = String.Empty         '(2019.7)
            .strCOMMENT4 = String.Empty         '(2019.7)
            .strCOMMENT5 = String.Empty         '(2019.7)
            .strCOMMENT6 = String.Empty         '(2019.7)
            .decIRISUU = 0                      '(2004.11.04)
            .intTANI = 0                        '(2004.11.04)
            .decTEIKA = 0                        '(2006.04.23)

            .intHKUBN = 0           '(2016.11.14)
            .intTKUBN = 0           '(2016.11.14)
            .intTTIME = 0           '(2016.11.14)
            .lngJYTANTO = 0           '(2016.11.14)
            .intYSYODENP = 0           '発注伝票(2018.7)

            .intSIDENP = 0           '(2017.09.21)
            .intSIGYO = 0           '(2017.09.21)
            .decSIKOSU = 0           '(2017.09.21)
            .decHAKOSUU = 0           '(2023.05.11)

            .strTANINM = String.Empty           '(2023.05.11)
            .strOPEN1 = String.Empty            '(2023.05.11)
        End With
    End Sub


    ''' <summary>
    ''' Cuts a string to at most intBYTE bytes as counted in Shift_JIS. For example, a text that is
    ''' 10 bytes long with intBYTE 6 is decoded from its first 6 bytes. Text within the limit is
    ''' returned unchanged. intBYTE must not be negative once a cut is needed.
    ''' </summary>
    Private Function Fncバイトカット(ByVal strDATA As String, ByVal intBYTE As Integer) As String

        Dim strRtn As String
        Dim intRtn As Integer
        Dim objenc As System.Text.Encoding

        strRtn = ""

        objenc = System.Text.Encoding.GetEncoding("Shift_JIS")

        ' In VB, Nothing and an empty string both compare equal to Nothing, so either one returns
        ' an empty string.
        If strDATA = Nothing Then
            '処理なし
        Else
            intRtn = objenc.GetByteCount(strDATA)

            If intRtn <= intBYTE Then
                strRtn = strDATA
            Else
                Dim btSrctmp As Byte()
                btSrctmp = objenc.GetBytes(strDATA)
                strRtn = objenc.GetString(btSrctmp, 0, intBYTE)
                ' If the decoded cut ends in '・', it is redone one byte shorter. This can only
                ' happen when intBYTE is at least 1.
                If strRtn.EndsWith("・") Then
                    strRtn = objenc.GetString(btSrctmp, 0, intBYTE - 1)
                End If
            End If
        End If

        Fncバイトカット = strRtn
    End Function

#Region "コメントタイトル取得"
    ''' <summary>
    ''' Builds a separate name-master helper on the shared connection and fills the six comment
    ''' titles from one table lookup. For each title N, it takes NM from the first row whose SUB
    ''' equals N, or an empty string when no row matches. When fncMainDBTable returns False, the
    ''' titles keep their defaults.
    ''' </summary>
    Private Sub LoadCommentTitle()
        Dim commonSName As clsSNAME.mclsSNAME = New clsSNAME.mclsSNAME()
        commonSName.mcnnMate = Me.mcnnMate
        commonSName.mobjcommDB = mobjcommDB
        ' The CommentTitle object is created before the lookup, so _commentTitle is no longer
        ' Nothing even when the lookup fails, and the properties below do not retry.
        _commentTitle = New CommentTitle()
        With commonSName
            .mintKaisya = mobjcommDB.Xml初期設定.Xml会社
            Dim dtbTable As System.Data.DataTable = New DataTable()
            If .fncMainDBTable(dtbTable, 351, 1, 6) Then
                _commentTitle.Comment1 = dtbTable.AsEnumerable.Where(Function(c As DataRow) (c.Field(Of Integer)("SUB") = 1)).Select(Function(c As DataRow) (c.Field(Of String)("NM"))).DefaultIfEmpty(String.Empty).First()
                _commentTitle.Comment2 = dtbTable.AsEnumerable.Where(Function(c As DataRow) (c.Field(Of Integer)("SUB") = 2)).Select(Function(c As DataRow) (c.Field(Of String)("NM"))).DefaultIfEmpty(String.Empty).First()
                _commentTitle.Comment3 = dtbTable.AsEnumerable.Where(Function(c As DataRow) (c.Field(Of Integer)("SUB") = 3)).Select(Function(c As DataRow) (c.Field(Of String)("NM"))).DefaultIfEmpty(String.Empty).First()
                _commentTitle.Comment4 = dtbTable.AsEnumerable.Where(Function(c As DataRow) (c.Field(Of Integer)("SUB") = 4)).Select(Function(c As DataRow) (c.Field(Of String)("NM"))).DefaultIfEmpty(String.Empty).First()
                _commentTitle.Comment5 = dtbTable.AsEnumerable.Where(Function(c As DataRow) (c.Field(Of Integer)("SUB") = 5)).Select(Function(c As DataRow) (c.Field(Of String)("NM"))).DefaultIfEmpty(String.Empty).First()
                _commentTitle.Comment6 = dtbTable.AsEnumerable.Where(Function(c As DataRow) (c.Field(Of Integer)("SUB") = 6)).Select(Function(c As DataRow) (c.Field(Of String)("NM"))).DefaultIfEmpty(String.Empty).First()
            End If
        End With
    End Sub

    Private _commentTitle As CommentTitle
    ''' <summary>
    ''' Each CommentTitleN property loads all six titles on first access and afterwards reads the
    ''' cached object.
    ''' </summary>
    Public ReadOnly Property CommentTitle1 As String
        Get
            If (_commentTitle Is Nothing) Then
                LoadCommentTitle()
            End If

            Return _commentTitle.Comment1
        End Get
    End Property

    Public ReadOnly Property CommentTitle2 As String
        Get
            If (_commentTitle Is Nothing) Then
                LoadCommentTitle()
            End If

            Return _commentTitle.Comment2
        End Get
    End Property

    Public ReadOnly Property CommentTitle3 As String
        Get
            If (_commentTitle Is Nothing) Then
                LoadCommentTitle()
            End If

            Return _commentTitle.Comment3
        End Get
    End Property

    Public ReadOnly Property CommentTitle4 As String
        Get
            If (_commentTitle Is Nothing) Then
                LoadCommentTitle()
            End If

            Return _commentTitle.Comment4
        End Get
    End Property

    Public ReadOnly Property CommentTitle5 As String
        Get
            If (_commentTitle Is Nothing) Then
                LoadCommentTitle()
            End If

            Return _commentTitle.Comment5
        End Get
    End Property

    Public ReadOnly Property CommentTitle6 As String
        Get
            If (_commentTitle Is Nothing) Then
                LoadCommentTitle()
            End If

            Return _commentTitle.Comment6
        End Get
    End Property
#End Region

#Region "受注伝票(WS)取得"
    ''' <summary>
    ''' Fills dtbTable with the lines of one slip. It returns False only when the executor returns
    ''' -1; any other return value counts as success.
    ''' </summary>
    Public Function Load受注伝票WS(ByVal udtKey As Data_Key, ByRef dtbTable As System.Data.DataTable) As Boolean
        Dim sqlStatement = Get受注伝票WSSql(udtKey)
        If FncSQL_DataTable_EXEC(sqlStatement, dtbTable) = -1 Then
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' Builds the WHERE body for a single slip: base lines (BGYO 0) not marked deleted, matched by
    ''' company, date, store and sequence. The key values are formatted into the text as literals.
    ''' </summary>
    Private Function Get受注伝票WSSql(ByVal udtKey As Data_Key) As String
        Dim Sql = New StringBuilder()
        Sql.Append("  J.KAISYA = {0} ")
        Sql.Append("  AND J.S_DATE = {1} ")
        Sql.Append("  AND J.TENPO = {2} ")
        Sql.Append("  AND J.SEQ = {3} ")
        Sql.Append("  AND J.BGYO = 0 ")
        Sql.Append("  AND J.DELDATE = 0 ")

        Return Get受注伝票WSSql(String.Format(Sql.ToString(), udtKey.intKAISYA, udtKey.intS_DATE, udtKey.intTENPO, udtKey.intSEQ))
    End Function

    ''' <summary>
    ''' Wraps a WHERE body in the worksheet SELECT. The body is appended directly before ORDER BY,
    ''' so it must end with a space, as both callers' bodies do.
    ''' </summary>
    Private Function Get受注伝票WSSql(ByVal whereStatement As String) As String

        Dim Sql = New StringBuilder()
        Sql.Append("SELECT ")
        Sql.Append("  COALESCE(J.S_DATE, 0) AS SDATE, ")
        Sql.Append("  COALESCE(J.TENPO, 0) AS TENPO, ")
        Sql.Append("  COALESCE(J.SEQ, 0) AS SEQ, ")
        Sql.Append("  COALESCE(K.ZIPCD, ' ') AS ZIPCD, ")
        Sql.Append("  COALESCE(K.ADDR1, ' ') AS ADDR1, ")
        Sql.Append("  COALESCE(K.ADDR2, ' ') AS ADDR2, ")
        Sql.Append("  COALESCE(K.ADDR3, ' ') AS ADDR3, ")
        Sql.Append("  COALESCE(K.NM, ' ') AS NM, ")
        Sql.Append("  COALESCE(K.NM2, ' ') AS NM2, ")
        Sql.Append("  COALESCE(J.HDATE, 0) AS HDATE, ")
        Sql.Append("  COALESCE(J.COMMENT1, ' ') AS COMMENT1, ")
        Sql.Append("  COALESCE(J.COMMENT2, ' ') AS COMMENT2, ")
        Sql.Append("  COALESCE(J.COMMENT3, ' ') AS COMMENT3, ")
        Sql.Append("  COALESCE(J.COMMENT4, ' ') AS COMMENT4, ")
        Sql.Append("  COALESCE(J.COMMENT5, ' ') AS COMMENT5, ")
        Sql.Append("  COALESCE(J.COMMENT6, ' ') AS COMMENT6, ")
        ' The product name comes from SYOHN when JAN is nonzero and from the BUMON name when JAN
        ' is 0. A missing join row gives a single space.
        Sql.Append("  CASE WHEN J.JAN=0 THEN COALESCE(B.NM, ' ') ")
        Sql.Append("       ELSE COALESCE(S.NM, ' ') ")
        Sql.Append("  END AS SYOHN, ")
        Sql.Append("  COALESCE(J.JAN, 0) AS JAN, ")
        Sql.Append("  COALESCE(J.HINBAN, ' ') AS HINBAN, ")
        Sql.Append("  COALESCE(J.KOSU, 0) AS KOSU, ")
        Sql.Append("  COALESCE(J.DKIN, 0) AS DKIN, ")
        Sql.Append("  COALESCE(J.URKIN, 0) AS URKIN, ")
        Sql.Append("  COALESCE(J.URKEI, 0) AS URKEI, ")
        Sql.Append("  COALESCE(J.MEMO, ' ') AS MEMO, ")
        Sql.Append("  SUM(J.URKEI) over (partition by J.S_DATE,J.TENPO,J.SEQ) AS SUBTOTAL, ")
        Sql.Append("  SUM(J.URKEIS) over (partition by J.S_DATE,J.TENPO,J.SEQ) AS TOTAL ")
        Sql.Append("FROM ")
        Sql.Append("  JYTZM J ")
        Sql.Append("  LEFT JOIN KMF K ON (K.KAISYA=J.KAISYA AND K.CCD=J.KYAKU) ")
        Sql.Append("  LEFT JOIN SYOHN S ON (S.KAISYA=J.KAISYA AND S.TENPO=J.TENPO AND S.CD=J.JAN) ")
        Sql.Append("  LEFT JOIN BUMON B ON (B.KAISYA=J.KAISYA AND B.CD=J.BUMON) ")
        Sql.Append("WHERE ")
        Sql.Append(whereStatement)
        Sql.Append("ORDER BY SDATE,TENPO,SEQ,GYO,BGYO ")
        Return Sql.ToString()
    End Function
#End Region

#Region "出荷依頼書(WS)取得"
    ''' <summary>
    ''' Same flow as Load受注伝票WS, but for a set of individual slip lines.
    ''' </summary>
    Public Function Load出荷依頼書WS(ByVal udtKeys As IEnumerable(Of Data_Key), ByRef dtbTable As System.Data.DataTable) As Boolean
        Dim sqlStatement = Get出荷依頼書WSSql(udtKeys)
        If FncSQL_DataTable_EXEC(sqlStatement, dtbTable) = -1 Then
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' Starts from "(1=0)" and ORs one group per key, each matching by GYO as well as by slip. An
    ''' empty key list selects no rows, and two keys give "(1=0) OR (...) OR (...)".
    ''' </summary>
    Public Function Get出荷依頼書WSSql(ByVal udtKeys As IEnumerable(Of Data_Key)) As String
        Dim Sql = New StringBuilder()
        Sql.Append("(1=0) ")
        For Each udtKey In udtKeys
            Sql.AppendFormat("OR (J.KAISYA = {0} AND J.S_DATE={1} AND J.TENPO={2} AND J.SEQ={3} AND J.GYO={4} AND J.BGYO=0 AND J.DELDATE=0) ", udtKey.intKAISYA, udtKey.intS_DATE, udtKey.intTENPO, udtKey.intSEQ, udtKey.intGyo)
        Next

        Return Get受注伝票WSSql(Sql.ToString())
    End Function
#End Region

    ''' <summary>
    ''' Finds the order slip linked to one sales record and returns its six comments. The subquery
    ''' takes the sales row's MIXANBN as the JYTZM sequence and its SKEIANBN as the date, using
    ''' absolute values, with NULL becoming 0. For example, MIXANBN -123 matches SEQ 123. Company
    ''' comes from mintKaisya, not from a parameter.
    ''' </summary>
    Public Function GetCommentByUrtzm(ByVal sdate As Integer, ByVal tenpo As Integer, ByVal regno As Integer,
                                      ByVal denp As Integer, ByVal kubn As Integer) As Comment
        mstrSQL = "SELECT "
        mstrSQL &= "  COALESCE(J.COMMENT1, ' ') AS COMMENT1, "
        mstrSQL &= "  COALESCE(J.COMMENT2, ' ') AS COMMENT2, "
        mstrSQL &= "  COALESCE(J.COMMENT3, ' ') AS COMMENT3, "
        mstrSQL &= "  COALESCE(J.COMMENT4, ' ') AS COMMENT4, "
        mstrSQL &= "  COALESCE(J.COMMENT5, ' ') AS COMMENT5, "
        mstrSQL &= "  COALESCE(J.COMMENT6, ' ') AS COMMENT6 "
        mstrSQL &= "FROM "
        mstrSQL &= "  JYTZM J "
        mstrSQL &= "  , (  "
        mstrSQL &= "    SELECT "
        mstrSQL &= "      KAISYA "
        mstrSQL &= "      , TENPO  "
        mstrSQL &= "      , CASE WHEN MIXANBN IS NULL THEN 0 "
        mstrSQL &= "             WHEN MIXANBN < 0 THEN -1 * MIXANBN "
        mstrSQL &= "             ELSE MIXANBN "
        mstrSQL &= "        END JYSEQ "
        mstrSQL &= "      , CASE WHEN SKEIANBN IS NULL THEN 0 "
        mstrSQL &= "             WHEN SKEIANBN < 0 THEN -1 * SKEIANBN "
        mstrSQL &= "             ELSE SKEIANBN "
        mstrSQL &= "        END JYSDATE "
        mstrSQL &= "    FROM "
        mstrSQL &= "      URTZM  "
        mstrSQL &= "    WHERE "
        mstrSQL &= "      KAISYA = " & mintKaisya
        mstrSQL &= "      AND S_DATE = " & sdate
        mstrSQL &= "      AND TENPO = " & tenpo
        mstrSQL &= "      AND REGNO = " & regno
        mstrSQL &= "      AND DENP = " & denp
        mstrSQL &= "      AND KUBN = " & kubn
        mstrSQL &= "      AND BGYO = 0  "
        mstrSQL &= "      AND DELDATE = 0 "
        mstrSQL &= "  ) U  "
        mstrSQL &= "WHERE "
        mstrSQL &= "  J.KAISYA = U.KAISYA  "
        mstrSQL &= "  AND J.TENPO = U.TENPO  "
        mstrSQL &= "  AND J.SEQ = U.JYSEQ  "
        mstrSQL &= "  AND J.S_DATE = U.JYSDATE  "
        mstrSQL &= "  AND J.BGYO = 0  "
        mstrSQL &= "  AND J.DELDATE = 0 "

        Dim comment = New Comment()
        ' Only the first matching row is read; with no row, or when the query fails, the Comment
        ' is returned as newly constructed.
        If fncSQL_Read_Exec() Then
            If mdrdMate.Read() Then
                ' GetString is safe on these columns because COALESCE turns NULL into a single
                ' space, so a blank comment comes back as " " rather than empty.
                comment.Comment1 = mdrdMate.GetString(mdrdMate.GetOrdinal("COMMENT1"))
                comment.Comment2 = mdrdMate.GetString(mdrdMate.GetOrdinal("COMMENT2"))
                comment.Comment3 = mdrdMate.GetString(mdrdMate.GetOrdinal("COMMENT3"))
                comment.Comment4 = mdrdMate.GetString(mdrdMate.GetOrdinal("COMMENT4"))
                comment.Comment5 = mdrdMate.GetString(mdrdMate.GetOrdinal("COMMENT5"))
                comment.Comment6 = mdrdMate.GetString(mdrdMate.GetOrdinal("COMMENT6"))
            End If

        End If

        If Not (mdrdMate Is Nothing) Then
            mdrdMate.Close()
        End If

        Return comment
    End Function

    'データベースに書き込む
    Public Function Insert(ByVal key As Data_Key, ByVal item As Data_M) As Boolean

        Me.mintKaisya = key.intKAISYA
        Me.mudtKey = key

        'INSERT文の作成
        Call Me.subMakeSQL_Insert_M(item)

        Return FncSQL_Write_Exec_No()
    End Function

    'データベースに書き込む
    Public Function [Update](ByVal key As Data_Key, ByVal item As Data_M) As Boolean

        Me.mintKaisya = key.intKAISYA
        Me.mudtKey = key

        'UPDATE文の作成
        Call Me.subMakeSQL_UpDate_M(item)

        Return FncSQL_Write_Exec_No()
    End Function

    ''' <summary>
    ''' Passes False and an empty Data_M to the delete builder, then runs the result; the key is
    ''' taken from the instance fields set just above.
    ''' </summary>
    Public Function SetDELDATE(key As Data_Key) As Boolean
        mintKaisya = key.intKAISYA
        mudtKey = key

        'データ削除SQL作成
        Me.subMakeSQL_Delete_M(False, New Data_M())

        Return FncSQL_Write_Exec_No()
    End Function

    ''' <summary>
    ''' Removes every row of the slip for all GYO and BGYO values, including rows whose DELDATE is
    ''' already set. The other queries here skip such rows.
    ''' </summary>
    Public Function Delete(ByVal key As Data_Key) As Boolean

        '-----取得SQL文の作成
        mstrSQL = " DELETE FROM JYTZM "
        mstrSQL = mstrSQL & " WHERE "
        mstrSQL = mstrSQL & "       KAISYA = " & key.intKAISYA
        mstrSQL = mstrSQL & "   AND S_DATE = " & key.intS_DATE
        mstrSQL = mstrSQL & "   AND TENPO  = " & key.intTENPO
        mstrSQL = mstrSQL & "   AND SEQ    = " & key.intSEQ

        'SQL文の実行
        Return FncSQL_Write_Exec_No()
    End Function

    ''' <summary>
    ''' Returns one key per distinct date and store that has the given sequence, with the company
    ''' and sequence copied from the arguments and intGyo left unset. When the query fails, the
    ''' result is an empty array.
    ''' </summary>
    Public Function GetKeys(ByVal kaisya As Integer, ByVal seqNo As Integer) As IEnumerable(Of Data_Key)
        mstrSQL = "SELECT DISTINCT "
        mstrSQL &= "  KAISYA "
        mstrSQL &= "  , S_DATE "
        mstrSQL &= "  , TENPO "
        mstrSQL &= "  , SEQ "
        mstrSQL &= "FROM "
        mstrSQL &= "  JYTZM "
        mstrSQL &= "WHERE "
        mstrSQL &= "  KAISYA = " & kaisya.ToString()
        mstrSQL &= "  AND SEQ = " & seqNo.ToString()

        If fncSQL_Read_Exec() = False Then
            Dim keys() As Data_Key = {}
            Return keys
        Else
            Dim keys As List(Of Data_Key) = New List(Of Data_Key)()
            Dim key As Data_Key
            While mdrdMate.Read() = True
                key.intKAISYA = kaisya
                key.intS_DATE = CInt(mdrdMate("S_DATE"))
                key.intTENPO = CInt(mdrdMate("TENPO"))
                key.intSEQ = seqNo
                keys.Add(key)
            End While
            mdrdMate.Close()
            Return keys
        End If
    End Function

    ''' <summary>
    ''' Sums KOSU over non-deleted rows that carry the given YSYODENP; NVL makes the result 0 when
    ''' no row matches. It uses its own command and local SQL, so mstrSQL and mdrdMate are left
    ''' untouched.
    ''' </summary>
    Public Function GetYoyakuKosu(ByVal kaisya As Integer, ByVal ysyoDenp As Integer) As Decimal
        Dim result As Decimal = 0
        Dim strSQL As String

        strSQL = " SELECT"
        strSQL &= "   NVL(SUM(KOSU), 0)"
        strSQL &= " FROM"
        strSQL &= "   JYTZM"
        strSQL &= " WHERE"
        strSQL &= "   KAISYA = " & kaisya
        strSQL &= "   AND YSYODENP = " & ysyoDenp
        strSQL &= "   AND DELDATE = 0"

        Try
            Using cmd As Oracle.DataAccess.Client.OracleCommand = mcnnMate.CreateCommand()
                ' Attaching mtrnOracle lets the sum see rows written earlier in the same open
                ' transaction.
                cmd.Transaction = mtrnOracle
                cmd.CommandText = strSQL
                ' With Option Strict Off, the scalar returned by ExecuteScalar is converted to
                ' Decimal implicitly.
                result = cmd.ExecuteScalar
            End Using
        Catch ex As Exception
            ' On failure the error is logged and -1 is returned, as the class's counts do.
            mobjcommDB.psbログ出力ERR(C_PGMID, strSQL, Nothing)
            result = -1
        End Try

        Return result

    End Function

    '件数チェック
    Function FncJYTZM_Check() As Integer
        'SQLの組み立て
        mstrSQL = " SELECT "
        mstrSQL = mstrSQL & "    COUNT(*) "
        mstrSQL = mstrSQL & "  FROM JYTZM "
        mstrSQL = mstrSQL & " WHERE "
        mstrSQL = mstrSQL & "       KAISYA = " & mintKaisya

        '↓↓↓'03.12.01
        If mudtKey.intS_DATE > 0 Then
            '↑↑↑'03.12.01
            mstrSQL = mstrSQL & "   AND S_DATE = " & mudtKey.intS_DATE
        End If
        If mudtKey.intTENPO > 0 Then
            mstrSQL = mstrSQL & "   AND TENPO  = " & mudtKey.intTENPO
        End If
        '↓↓↓'03.12.01

        If mudtKey.intSEQ > 0 Then
            mstrSQL = mstrSQL & "   AND SEQ   = " & mudtKey.intSEQ
        End If
        '↑↑↑'03.12.01
        mstrSQL = mstrSQL & "   AND GYO  = " & mintGyo
        mstrSQL = mstrSQL & "   AND DELDATE = 0 "
        If fncSQL_Read_Exec() Then
            With mdrdMate
                If .Read() Then
                    FncJYTZM_Check = .Item(0)
                Else
                    FncJYTZM_Check = 0
                End If
            End With
        Else
            FncJYTZM_Check = -1
        End If
        If Not (mdrdMate Is Nothing) Then mdrdMate.Close()

    End Function

    '削除処理メイン
    Function FncJYTZM_Delete_Syori_Main() As Boolean
        Dim i As Integer

        FncJYTZM_Delete_Syori_Main = True

        '更新条件に達した場合、内部でSQL文の実行も行なう
        For i = 1 To mintM_udt_Max
            If FncJYTZM_Delete_SUB(i) = False Then
                FncJYTZM_Delete_Syori_Main = False
                Exit For
            End If
        Next

        ' The log line is written only when every entry succeeded, and reports mintDel_Co as the
        ' number of deletions.
        If FncJYTZM_Delete_Syori_Main = True Then
            ' The date is formatted with "0000/00/00", so 12345678 prints as "1234/56/78". The
            ' person-in-charge format prints at least one digit.
            Call mobjcommDB.psbログ出力("clsJYTZM " & ",受注登録  " & ",受注日付 : " & Format(mudtKey.intS_DATE, "0000/00/00") & " ," _
                                      & "受注店舗 : " & mudtKey.intTENPO & " ," _
                                      & "受注連番 : " & mudtKey.intSEQ & " ," _
                                      & "担当者 : " & Format(mlngTANTO, "#############0") & " ," _
                                      & mintDel_Co & "件削除登録しました。")
        End If

    End Function

End Class
