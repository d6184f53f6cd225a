' Reads JYTZM detail rows for one company into the shared mudtM array, and finds the highest GYO
' under a single key. Both methods put their SELECT text into mstrSQL and call fncSQL_Read_Exec.
' On success they walk the shared reader mdrdMate, and they close it before returning. The company
' comes from mintKaisya and the key filters from mudtKey, so both must be set before either call.
' Results stay in class fields (mudtM and mintMax, or mintLast_GYO), and the Boolean return only
' says whether the query ran. Option Strict Off lets the untyped reader values be assigned
' straight into typed fields.
Option Strict Off
Option Explicit On
Imports System.Data.OleDb
Imports Oracle.DataAccess.Client
Partial Public Class ClsJYTZM
    '制約転送明細ファイル Class

    Private Function FncJYTZM_Data_Get() As Boolean
        ' Starts as True, but the read result below always overwrites it.
        FncJYTZM_Data_Get = True
        'データセット
        mstrSQL = ""
        ' Every column is wrapped in NVL so a null comes back as 0 or a single space; a DBNull
        ' would make the typed assignments below fail at run time.
        mstrSQL = " SELECT "
        mstrSQL += "   NVL(KUBN    ,0 ) AS KUBN   "
        mstrSQL += "  ,NVL(MKUBN   ,0 ) AS MKUBN  "
        '2007/03/12 CHANGE START
        mstrSQL += "  ,NVL(KYAKU   ,0 ) AS KYAKU  "
        '2007/03/12 CHANGE END
        mstrSQL += "  ,NVL(DDATE   ,0 ) AS DDATE  "
        mstrSQL += "  ,NVL(DENP    ,0 ) AS DENP   "
        mstrSQL += "  ,NVL(CCD     ,0 ) AS CCD    "
        mstrSQL += "  ,NVL(GYO     ,0 ) AS GYO    "
        mstrSQL += "  ,NVL(BGYO    ,0 ) AS BGYO   "
        mstrSQL += "  ,NVL(TANTO   ,0 ) AS TANTO  "
        mstrSQL += "  ,NVL(SIIRE   ,0 ) AS SIIRE  "
        mstrSQL += "  ,NVL(MAKER   ,0 ) AS MAKER  "
        mstrSQL += "  ,NVL(BUMON   ,0 ) AS BUMON  "
        mstrSQL += "  ,NVL(KYKSU   ,0 ) AS KYKSU  "
        mstrSQL += "  ,NVL(JAN     ,0 ) AS JAN    "
        mstrSQL += "  ,NVL(MIX     ,0 ) AS MIX    "
        mstrSQL += "  ,NVL(ITAK    ,0 ) AS ITAK   "
        mstrSQL += "  ,NVL(TOKUBAI ,0 ) AS TOKUBAI"
        mstrSQL += "  ,NVL(TAXKUBN ,0 ) AS TAXKUBN" '2005/10/19
        mstrSQL += "  ,NVL(KOSU    ,0 ) AS KOSU   "
        mstrSQL += "  ,NVL(DKIN    ,0 ) AS DKIN   "
        mstrSQL += "  ,NVL(DKINS   ,0 ) AS DKINS  "
        mstrSQL += "  ,NVL(UKIN    ,0 ) AS UKIN   "
        mstrSQL += "  ,NVL(UKINS   ,0 ) AS UKINS  "
        mstrSQL += "  ,NVL(URKIN   ,0 ) AS URKIN  "
        mstrSQL += "  ,NVL(URKINS  ,0 ) AS URKINS "
        mstrSQL += "  ,NVL(DKEI    ,0 ) AS DKEI   "
        mstrSQL += "  ,NVL(DKEIS   ,0 ) AS DKEIS  "
        mstrSQL += "  ,NVL(UKEI    ,0 ) AS UKEI   "
        mstrSQL += "  ,NVL(UKEIS   ,0 ) AS UKEIS  "
        mstrSQL += "  ,NVL(URKEI   ,0 ) AS URKEI  "
        mstrSQL += "  ,NVL(URKEIS  ,0 ) AS URKEIS "
        mstrSQL += "  ,NVL(NKUBN   ,0 ) AS NKUBN  "
        mstrSQL += "  ,NVL(NEBK    ,0 ) AS NEBK   "
        mstrSQL += "  ,NVL(NEBKS   ,0 ) AS NEBKS  "
        mstrSQL += "  ,NVL(SKEIANBN,0 ) AS SKEIANBN"
        mstrSQL += "  ,NVL(MIXANBN ,0 ) AS MIXANBN"   '2013/04/23 add
        mstrSQL += "  ,NVL(TAXANBN ,0 ) AS TAXANBN"   '2005/10/19
        mstrSQL += "  ,NVL(KYKSO   ,0 ) AS KYKSO  "
        mstrSQL += "  ,NVL(KYKSO1  ,0 ) AS KYKSO1 "
        mstrSQL += "  ,NVL(UTIME   ,0 ) AS UTIME  "
        mstrSQL += "  ,NVL(ZKOSIN  ,0 ) AS ZKOSIN "
        ' Text columns default to a single space instead of 0.
        mstrSQL += "  ,NVL(HINBAN  , ' ' ) AS HINBAN "
        mstrSQL += "  ,NVL(COLONO  ,0 ) AS COLONO "
        mstrSQL += "  ,NVL(SIZENO  ,0 ) AS SIZENO "
        mstrSQL += "  ,NVL(KISETU  ,0 ) AS KISETU "
        mstrSQL += "  ,NVL(SSIZE      , ' ') AS SSIZE "
        mstrSQL += "  ,NVL(COLOR      , ' ') AS COLOR "

        mstrSQL += "  ,NVL(SENDFLAG,0 ) AS SENDFLAG "
        mstrSQL += "  ,NVL(KAKFLAG ,0 ) AS KAKFLAG "
        mstrSQL += "  ,NVL(ENDFLAG ,0 ) AS ENDFLAG "
        mstrSQL += "  ,NVL(UDATE   ,0 ) AS UDATE "
        mstrSQL += "  ,NVL(HDATE   ,0 ) AS HDATE "
        mstrSQL += "  ,NVL(EDATE   ,0 ) AS EDATE "
        mstrSQL += "  ,NVL(RITU    ,0 ) AS RITU "
        mstrSQL += "  ,NVL(HADENP  ,0 ) AS HADENP "
        mstrSQL += "  ,NVL(HAGYO   ,0 ) AS HAGYO "
        mstrSQL += "  ,NVL(NOKOSU  ,0 )  AS NOKOSU "
        mstrSQL += "  ,NVL(NODATE  ,0 )  AS NODATE "
        mstrSQL += "  ,NVL(DEKOSU  ,0 )  AS DEKOSU "
        mstrSQL += "  ,NVL(DEDATE  ,0 )  AS DEDATE "
        mstrSQL += "  ,NVL(NCSVDATE,0 )  AS NCSVDATE "
        mstrSQL += "  ,NVL(DCSVDATE,0 )  AS DCSVDATE "
        mstrSQL += "  ,NVL(SONOTA1 ,0 )  AS SONOTA1  "
        mstrSQL += "  ,NVL(SONOTA2 ,0 )  AS SONOTA2  "
        mstrSQL += "  ,NVL(VDATE   ,0 )  AS VDATE    "
        mstrSQL += "  ,NVL(MEMO    ,' ') AS MEMO "
        mstrSQL += "  ,NVL(COMMENT1    ,' ') AS COMMENT1 "
        mstrSQL += "  ,NVL(COMMENT2    ,' ') AS COMMENT2 "
        mstrSQL += "  ,NVL(COMMENT3    ,' ') AS COMMENT3 "
        mstrSQL += "  ,NVL(COMMENT4    ,' ') AS COMMENT4 "
        mstrSQL += "  ,NVL(COMMENT5    ,' ') AS COMMENT5 "
        mstrSQL += "  ,NVL(COMMENT6    ,' ') AS COMMENT6 "
        mstrSQL += "  ,NVL(IRISUU , 0) AS IRISUU "
        mstrSQL += "  ,NVL(TANI   , 0) AS TANI "
        mstrSQL += "  ,NVL(TEIKA  , 0) AS TEIKA "
        mstrSQL += "  ,NVL(HKUBN  , 0) AS HKUBN "
        mstrSQL += "  ,NVL(TKUBN  , 0) AS TKUBN "
        mstrSQL += "  ,NVL(TTIME  , 0) AS TTIME "
        mstrSQL += "  ,NVL(JYTANTO  , 0) AS JYTANTO "
        mstrSQL += "  ,NVL(YSYODENP , 0) AS YSYODENP "
        mstrSQL += "  ,NVL(SIDENP , 0) AS SIDENP "
        mstrSQL += "  ,NVL(SIGYO  , 0) AS SIGYO "
        mstrSQL += "  ,NVL(SIKOSU , 0) AS SIKOSU "
        mstrSQL += "  ,NVL(HAKOSUU, 0) AS HAKOSUU "
        mstrSQL += "  ,NVL(TANINM , ' ') AS TANINM "
        mstrSQL += "  ,NVL(OPEN1 , ' ') AS OPEN1 "
        '>>>2014/09/25 消費税 Mod START
        mstrSQL += "  ,COALESCE(TAXNO, 0) AS TAXNO "
        ' COALESCE with two arguments acts like the NVL calls above, giving 0 for null tax values.
        mstrSQL += "  ,COALESCE(TAXRATE, 0) AS TAXRATE "
        mstrSQL += "  ,COALESCE(TAXNO_D, 0) AS TAXNO_D "
        mstrSQL += "  ,COALESCE(TAXRATE_D, 0) AS TAXRATE_D "
        mstrSQL += "  ,COALESCE(TAXSWITCHFLAG, 0) AS TAXSWITCHFLAG "
        '<<<2014/09/25 消費税 Mod End

        mstrSQL += "  ,SYCATA_NM "

        ' SYCATA_NM, selected just above, is the one column with no null default, so its
        ' assignment below goes through ToString, which does not raise a cast error on DBNull.
        mstrSQL += " FROM JYTZM "
        mstrSQL += " WHERE "
        mstrSQL += "       KAISYA = " & mintKaisya
        ' Only rows with BGYO 0 and DELDATE 0 are read; the last-line lookup below uses the same
        ' BGYO 0 condition.
        mstrSQL += "   AND BGYO   =  0 "
        mstrSQL += "   AND DELDATE = 0 "
        ' Each key part narrows the search only when it is above 0, so a zeroed key returns every
        ' qualifying row for the company. For example, S_DATE set with TENPO and SEQ left at 0
        ' returns all TENPO and SEQ values for that S_DATE.
        If mudtKey.intS_DATE > 0 Then
            mstrSQL += "   AND S_DATE = " & mudtKey.intS_DATE
        End If
        If mudtKey.intTENPO > 0 Then
            mstrSQL += "   AND TENPO  = " & mudtKey.intTENPO
        End If
        If mudtKey.intSEQ > 0 Then
            mstrSQL += "   AND SEQ    = " & mudtKey.intSEQ
        End If
        ' Sorting by the key and then GYO fixes the order in which rows land in mudtM.
        mstrSQL += " ORDER BY S_DATE , TENPO , SEQ , GYO "

        '読込処理
        If fncSQL_Read_Exec() = True Then

            ' mudtM and mintMax are rebuilt from scratch on each successful read, discarding
            ' earlier contents.
            mintMax = 0
            ' ReDim to -1 leaves an empty array, and the loop grows it one slot per row, so data
            ' sits at indexes 1 to mintMax and index 0 stays unused. With three rows, mintMax ends
            ' at 3 and the array has four slots.
            ReDim mudtM(-1)

            Do Until mdrdMate.Read = False

                mintMax = mintMax + 1
                ReDim Preserve mudtM(mintMax)

                With mudtM(mintMax)

                    ' Values are assigned without explicit conversion; with Option Strict Off they
                    ' are converted at run time, so a value that does not fit its target field
                    ' raises an error.
                    .intKUBN = mdrdMate("KUBN")
                    .intMKUBN = mdrdMate("MKUBN")
                    .lngKYAKU = mdrdMate("KYAKU")
                    .lngCCD = mdrdMate("CCD")
                    .intDDATE = mdrdMate("DDATE")
                    .lngDENP = mdrdMate("DENP")
                    .intGYO = mdrdMate("GYO")
                    .intBGYO = mdrdMate("BGYO")
                    .lngTANTO = mdrdMate("TANTO")
                    .intSIIRE = mdrdMate("SIIRE")
                    .intMAKER = mdrdMate("MAKER")
                    .intBUMON = mdrdMate("BUMON")
                    .intKYKSU = mdrdMate("KYKSU")
                    .lngJAN = mdrdMate("JAN")
                    .intMIX = mdrdMate("MIX")
                    .intITAK = mdrdMate("ITAK")
                    .intTOKUBAI = mdrdMate("TOKUBAI")
                    .intTAXKUBN = mdrdMate("TAXKUBN")    '2005/10/19
                    .decKOSU = mdrdMate("KOSU")
                    .decDKIN = mdrdMate("DKIN")
                    .decDKINS = mdrdMate("DKINS")
                    .decUKIN = mdrdMate("UKIN")
                    .decUKINS = mdrdMate("UKINS")
                    .decURKIN = mdrdMate("URKIN")
                    .decURKINS = mdrdMate("URKINS")
                    .decDKEI = mdrdMate("DKEI")
                    .decDKEIS = mdrdMate("DKEIS")
                    .decUKEI = mdrdMate("UKEI")
                    .decUKEIS = mdrdMate("UKEIS")
                    ' The URKEI and URKEIS columns land in fields named decURKEN and decURKES, so
                    ' the column and field names differ here.
                    .decURKEN = mdrdMate("URKEI")
                    .decURKES = mdrdMate("URKEIS")
                    .intNKUBN = mdrdMate("NKUBN")
                    .decNEBK = mdrdMate("NEBK")
                    .decNEBKS = mdrdMate("NEBKS")
                    .decSKEIANBN = mdrdMate("SKEIANBN")
                    .decMIXANBN = mdrdMate("MIXANBN") '2013/04/23 add
                    .decTAXANBN = mdrdMate("TAXANBN")    '2005/10/19
                    ' KYKSO, KYKSO1 and UTIME are converted explicitly with CInt, while the other
                    ' fields rely on implicit conversion.
                    .intKYKSO = CInt(mdrdMate("KYKSO"))
                    .intKYKSO1 = CInt(mdrdMate("KYKSO1"))
                    .intUTIME = CInt(mdrdMate("UTIME"))
                    .intZKOSIN = mdrdMate("ZKOSIN")
                    .strHINBAN = mdrdMate("HINBAN")
                    .intCOLONO = mdrdMate("COLONO")
                    .intSIZENO = mdrdMate("SIZENO")
                    .intKISETU = mdrdMate("KISETU")
                    ' COLOR goes into strCOLONAME and SSIZE into strSIZENAME, next to the COLONO
                    ' and SIZENO numbers read just above.
                    .strCOLONAME = mdrdMate("COLOR")
                    .strSIZENAME = mdrdMate("SSIZE")

                    .intSENDFLAG = mdrdMate("SENDFLAG")
                    .intKAKFLAG = mdrdMate("KAKFLAG")
                    .intENDFLAG = mdrdMate("ENDFLAG")
                    .intUDATE = mdrdMate("UDATE")
                    .intHDATE = mdrdMate("HDATE")
                    .intEDATE = mdrdMate("EDATE")
                    .decRITU = mdrdMate("RITU")
                    .intHADENP = mdrdMate("HADENP")
                    .intHAGYO = mdrdMate("HAGYO")
                    .decNOKOSU = mdrdMate("NOKOSU")
                    .intNODATE = mdrdMate("NODATE")
                    .decDEKOSU = mdrdMate("DEKOSU")
                    .intDEDATE = mdrdMate("DEDATE")
                    .intNCSVDATE = mdrdMate("NCSVDATE")
                    .intDCSVDATE = mdrdMate("DCSVDATE")
                    .lngSONOTA1 = mdrdMate("SONOTA1")
                    .lngSONOTA2 = mdrdMate("SONOTA2")
                    .intVDATE = mdrdMate("VDATE")
                    .strMEMO = mdrdMate("MEMO")

                    .strCOMMENT1 = mdrdMate("COMMENT1")
                    .strCOMMENT2 = mdrdMate("COMMENT2")
                    .strCOMMENT3 = mdrdMate("COMMENT3")
                    .strCOMMENT4 = mdrdMate("COMMENT4")
                    .strCOMMENT5 = mdrdMate("COMMENT5")
                    .strCOMMENT6 = mdrdMate("COMMENT6")
                    .decIRISUU = mdrdMate("IRISUU")
                    .intTANI = mdrdMate("TANI")
                    .decTEIKA = mdrdMate("TEIKA")
                    .intHKUBN = mdrdMate("HKUBN")
                    .intTKUBN = mdrdMate("TKUBN")
                    .intTTIME = mdrdMate("TTIME")
                    .lngJYTANTO = mdrdMate("JYTANTO")
                    .intYSYODENP = mdrdMate("YSYODENP")
                    .intSIDENP = mdrdMate("SIDENP")
                    .intSIGYO = mdrdMate("SIGYO")
                    .decSIKOSU = mdrdMate("SIKOSU")
                    .decHAKOSUU = mdrdMate("HAKOSUU")
                    .strTANINM = mdrdMate("TANINM")
                    .strOPEN1 = mdrdMate("OPEN1")
                    '<<<2014/09/25 消費税 Mod START
                    .intTAXNO = mdrdMate("TAXNO")
                    .decTAXRATE = mdrdMate("TAXRATE")
                    .intTAXNO_D = mdrdMate("TAXNO_D")
                    .decTAXRATE_D = mdrdMate("TAXRATE_D")
                    .intTAXSWITCHFLAG = mdrdMate("TAXSWITCHFLAG")
                    '>>>2014/09/25 消費税 Mod End
                    .strSYCATA_NM = mdrdMate("SYCATA_NM").ToString

                End With

            Loop
            ' True means the query ran, even when it returned no rows, so callers must check
            ' mintMax for 0.
            FncJYTZM_Data_Get = True
        Else
            ' On failure, mintMax and mudtM keep whatever they held before the call.
            FncJYTZM_Data_Get = False
        End If

        ' The reader is closed on both paths so that the next query can reuse mdrdMate; the
        ' Nothing check guards the case where no reader exists.
        If Not (mdrdMate Is Nothing) Then mdrdMate.Close()

    End Function

    ''' <summary>
    ''' Stores in mintLast_GYO the highest GYO among BGYO 0 rows for the exact S_DATE, TENPO and SEQ
    ''' in mudtKey.
    ''' </summary>
    Public Function FncJYTZMLast_Gyo_Get() As Boolean
        FncJYTZMLast_Gyo_Get = True
        mstrSQL = " SELECT "
        ' NVL inside MAX counts a null GYO as 0. For rows with GYO 1, 2 and 5, the result is 5.
        mstrSQL += "    MAX(NVL(GYO ,0 )) AS GYO"
        mstrSQL += "   FROM JYTZM "
        mstrSQL += " WHERE "
        mstrSQL += "       KAISYA = " & mintKaisya
        ' Unlike the detail read, all three key parts are always applied, even when they are 0.
        mstrSQL += "   AND S_DATE = " & mudtKey.intS_DATE
        mstrSQL += "   AND TENPO  = " & mudtKey.intTENPO
        mstrSQL += "   AND SEQ    = " & mudtKey.intSEQ
        mstrSQL += "   AND BGYO    = 0 "

        'データ読込
        If fncSQL_Read_Exec() Then

            With mdrdMate

                If .Read = True Then
                    ' MAX over no matching rows still returns one row holding null, so for an
                    ' unused key this branch is the usual path and gives 0.
                    If IsDBNull(.Item("GYO")) Then
                        mintLast_GYO = 0
                    Else
                        mintLast_GYO = .Item("GYO")
                    End If
                Else
                    'データが無ければ0を設定
                    mintLast_GYO = 0
                End If

            End With

        Else
            ' When the query fails, mintLast_GYO keeps its previous value, so callers should check
            ' the return.
            FncJYTZMLast_Gyo_Get = False

        End If
        ' Closed here as in the detail read, whether or not the query succeeded.
        If Not (mdrdMate Is Nothing) Then mdrdMate.Close()

    End Function

End Class
