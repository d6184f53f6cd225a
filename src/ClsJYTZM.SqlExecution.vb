' Builds SQL text for the JYTZM table in the shared field mstrSQL and runs it through the shared
' command mcmdMate on connection mcnnMate. The update and delete builders only write mstrSQL, and
' FncSQL_Write_Exec_No runs whatever text is there, so a builder must be called right before each
' write. Deletion is logical: it stamps DELDATE, and every statement built here matches only rows
' whose DELDATE is 0. The insert path walks the line array, numbers each kept line, has
' subMakeSQL_Insert_M build its SQL and writes it inside the transaction mtrnOracle. The read
' helpers either leave an open reader in mdrdMate or load the rows into a caller's DataTable.
Option Strict On
Imports System.Data
Imports Oracle.DataAccess.Client
Imports clsSNAME.ClsSNAME
Imports clsCommDB.clsCommDB

Partial Public Class ClsJYTZM

    'コメントタイトルクラス
    Friend Class CommentTitle
        Friend Property Comment1 As String
        Friend Property Comment2 As String
        Friend Property Comment3 As String
        Friend Property Comment4 As String
        Friend Property Comment5 As String
        Friend Property Comment6 As String
        ''' <summary>
        ''' Starts every slot at String.Empty instead of Nothing, so callers can concatenate or
        ''' compare the titles without null checks.
        ''' </summary>
        Friend Sub New()
            Comment1 = String.Empty
            Comment2 = String.Empty
            Comment3 = String.Empty
            Comment4 = String.Empty
            Comment5 = String.Empty
            Comment6 = String.Empty
        End Sub
    End Class
    'コメントクラス
    Public Class Comment
        Public Property Comment1 As String
        Public Property Comment2 As String
        Public Property Comment3 As String
        Public Property Comment4 As String
        Public Property Comment5 As String
        Public Property Comment6 As String
        ''' <summary>
        ''' Like CommentTitle, every comment begins as String.Empty rather than Nothing.
        ''' </summary>
        Public Sub New()
            Comment1 = String.Empty
            Comment2 = String.Empty
            Comment3 = String.Empty
            Comment4 = String.Empty
            Comment5 = String.Empty
            Comment6 = String.Empty
        End Sub
    End Class

    ''' <summary>
    ''' Plain value fields whose names match the key columns used below (date, store, sequence,
    ''' line); mudtKey supplies intS_DATE, intTENPO and intSEQ to the WHERE clauses.
    ''' </summary>
    Public Structure Data_Key
        Public intKAISYA As Integer
        Public intS_DATE As Integer
        Public intTENPO As Integer
        Public intSEQ As Integer
        Public intGyo As Integer
    End Structure

    ''' ----------------------------------------------------------------
    ''' <summary>
    '''     Update文のSQL文を作成 </summary>
    ''' <param name="Item">
    '''     レコード項目 </param>
    ''' <remarks>
    ''' </remarks>
    ''' ----------------------------------------------------------------
    Private Sub subMakeSQL_UpDate_M(ByVal Item As Data_M)
        ' The colour and size names are cut to 10 bytes before their quotes are doubled, so the
        ' limit applies to the text as stored, not to the escaped literal.
        Dim strCOLONAME As String = ""
        Dim strSIZENAME As String = ""
        strCOLONAME = Fncバイトカット(Item.strCOLONAME, 10)
        strSIZENAME = Fncバイトカット(Item.strSIZENAME, 10)

        ' Rebuilds the whole row: every listed column is overwritten from Item. Numbers go in
        ' through VB's default string conversion. Strings are wrapped in quotes with any single
        ' quote doubled, so ab'c is sent as 'ab''c'.
        mstrSQL = " UPDATE JYTZM SET "
        mstrSQL = mstrSQL & "  KUBN    = " & Item.intKUBN
        mstrSQL = mstrSQL & " ,MKUBN   = " & Item.intMKUBN
        mstrSQL = mstrSQL & " ,KYAKU   = " & Item.lngKYAKU
        mstrSQL = mstrSQL & " ,CCD     = " & Item.lngCCD
        mstrSQL = mstrSQL & " ,DDATE   = " & Item.intDDATE
        mstrSQL = mstrSQL & " ,DENP    = " & Item.lngDENP
        mstrSQL = mstrSQL & " ,GYO     = " & Item.intGYO
        mstrSQL = mstrSQL & " ,BGYO    = " & Item.intBGYO

        mstrSQL = mstrSQL & " ,TANTO   = " & Item.lngTANTO
        mstrSQL = mstrSQL & " ,SIIRE   = " & Item.intSIIRE
        mstrSQL = mstrSQL & " ,MAKER   = " & Item.intMAKER
        mstrSQL = mstrSQL & " ,BUMON   = " & Item.intBUMON
        mstrSQL = mstrSQL & " ,KYKSU   = " & Item.intKYKSU
        mstrSQL = mstrSQL & " ,JAN     = " & Item.lngJAN
        mstrSQL = mstrSQL & " ,MIX     = " & Item.intMIX
        mstrSQL = mstrSQL & " ,ITAK    = " & Item.intITAK
        ' 仕入れのデータ（毎回洗い替え）
        mstrSQL = mstrSQL & " ,TOKUBAI = " & Item.intTOKUBAI
        mstrSQL = mstrSQL & " ,TAXKUBN = " & Item.intTAXKUBN
        mstrSQL = mstrSQL & " ,KOSU    = " & Item.decKOSU
        mstrSQL = mstrSQL & " ,DKIN    = " & Item.decDKIN
        mstrSQL = mstrSQL & " ,DKINS   = " & Item.decDKINS
        mstrSQL = mstrSQL & " ,UKIN    = " & Item.decUKIN
        mstrSQL = mstrSQL & " ,UKINS   = " & Item.decUKINS
        mstrSQL = mstrSQL & " ,URKIN   = " & Item.decURKIN
        mstrSQL = mstrSQL & " ,URKINS  = " & Item.decURKINS
        ' 計上のデータ（毎回洗い替え）
        mstrSQL = mstrSQL & " ,DKEI    = " & Item.decDKEI
        mstrSQL = mstrSQL & " ,DKEIS   = " & Item.decDKEIS
        mstrSQL = mstrSQL & " ,UKEI    = " & Item.decUKEI
        mstrSQL = mstrSQL & " ,UKEIS   = " & Item.decUKEIS
        ' URKEI and URKEIS take decURKEN and decURKES; the member names differ from the column
        ' names, so keep this pairing when editing either side.
        mstrSQL = mstrSQL & " ,URKEI   = " & Item.decURKEN
        mstrSQL = mstrSQL & " ,URKEIS  = " & Item.decURKES
        mstrSQL = mstrSQL & " ,NKUBN   = " & Item.intNKUBN
        mstrSQL = mstrSQL & " ,NEBK    = " & Item.decNEBK
        mstrSQL = mstrSQL & " ,NEBKS   = " & Item.decNEBKS
        mstrSQL = mstrSQL & " ,SKEIANBN = " & Item.decSKEIANBN
        mstrSQL = mstrSQL & " ,MIXANBN = " & Item.decMIXANBN
        mstrSQL = mstrSQL & " ,TAXANBN = " & Item.decTAXANBN
        mstrSQL = mstrSQL & " ,KYKSO   = " & Item.intKYKSO
        mstrSQL = mstrSQL & " ,KYKSO1  = " & Item.intKYKSO1
        mstrSQL = mstrSQL & " ,UTIME   = " & Item.intUTIME
        mstrSQL = mstrSQL & " ,ZKOSIN  = " & Item.intZKOSIN
        ' カラーサイズのデータ
        mstrSQL = mstrSQL & " ,HINBAN     = '" & Replace(Item.strHINBAN, "'", "''") & "'"
        mstrSQL = mstrSQL & " ,COLONO     = " & Item.intCOLONO
        mstrSQL = mstrSQL & " ,SIZENO     = " & Item.intSIZENO
        mstrSQL = mstrSQL & " ,KISETU     = " & Item.intKISETU
        mstrSQL = mstrSQL & " ,COLOR    = '" & Replace(strCOLONAME, "'", "''") & "'"
        mstrSQL = mstrSQL & " ,SSIZE    = '" & Replace(strSIZENAME, "'", "''") & "'"
        'H201512
        'その他のデーター
        mstrSQL = mstrSQL & " ,SENDFLAG     = " & Item.intSENDFLAG
        mstrSQL = mstrSQL & " ,KAKFLAG      = " & Item.intKAKFLAG
        mstrSQL = mstrSQL & " ,ENDFLAG      = " & Item.intENDFLAG

        'H201911保守
        mstrSQL = mstrSQL & " ,UDATE        = " & Item.intUDATE
        mstrSQL = mstrSQL & " ,HDATE        = " & Item.intHDATE
        mstrSQL = mstrSQL & " ,EDATE        = " & Item.intEDATE
        mstrSQL = mstrSQL & " ,RITU         = " & Item.decRITU
        mstrSQL = mstrSQL & " ,HADENP       = " & Item.intHADENP
        mstrSQL = mstrSQL & " ,HAGYO        = " & Item.intHAGYO

        mstrSQL = mstrSQL & "  ,NOKOSU = " & Item.decNOKOSU
        mstrSQL = mstrSQL & "  ,NODATE = " & Item.intNODATE
        mstrSQL = mstrSQL & "  ,DEKOSU = " & Item.decDEKOSU
        mstrSQL = mstrSQL & "  ,DEDATE = " & Item.intDEDATE

        mstrSQL = mstrSQL & "  ,NCSVDATE = " & Item.intNCSVDATE
        mstrSQL = mstrSQL & "  ,DCSVDATE = " & Item.intDCSVDATE

        mstrSQL = mstrSQL & "  ,SONOTA1  = " & Item.lngSONOTA1
        mstrSQL = mstrSQL & "  ,SONOTA2  = " & Item.lngSONOTA2

        mstrSQL = mstrSQL & "  ,VDATE    = " & Item.intVDATE

        mstrSQL = mstrSQL & "  ,MEMO = '" & Replace(Item.strMEMO, "'", "''") & "'"

        mstrSQL = mstrSQL & "  ,COMMENT1 = '" & Replace(Item.strCOMMENT1, "'", "''") & "'"

        mstrSQL = mstrSQL & "  ,COMMENT2 = '" & Replace(Item.strCOMMENT2, "'", "''") & "'"

        mstrSQL = mstrSQL & "  ,COMMENT3 = '" & Replace(Item.strCOMMENT3, "'", "''") & "'"

        mstrSQL = mstrSQL & "  ,COMMENT4 = '" & Replace(Item.strCOMMENT4, "'", "''") & "'"

        mstrSQL = mstrSQL & "  ,COMMENT5 = '" & Replace(Item.strCOMMENT5, "'", "''") & "'"

        mstrSQL = mstrSQL & "  ,COMMENT6 = '" & Replace(Item.strCOMMENT6, "'", "''") & "'"

        mstrSQL = mstrSQL & "  ,IRISUU = " & Item.decIRISUU
        mstrSQL = mstrSQL & "  ,TANI   = " & Item.intTANI
        mstrSQL = mstrSQL & "  ,TEIKA  = " & Item.decTEIKA

        mstrSQL = mstrSQL & "  ,HKUBN  = " & Item.intHKUBN
        mstrSQL = mstrSQL & "  ,TKUBN  = " & Item.intTKUBN
        mstrSQL = mstrSQL & "  ,TTIME  = " & Item.intTTIME
        mstrSQL = mstrSQL & "  ,JYTANTO  = " & Item.lngJYTANTO

        mstrSQL = mstrSQL & "  ,YSYODENP  = " & Item.intYSYODENP
        mstrSQL = mstrSQL & "  ,SIDENP = " & Item.intSIDENP
        mstrSQL = mstrSQL & "  ,SIGYO  = " & Item.intSIGYO

        mstrSQL = mstrSQL & "  ,SIKOSU = " & Item.decSIKOSU
        mstrSQL = mstrSQL & "  ,HAKOSUU = " & Item.decHAKOSUU

        ' TANINM and OPEN1 are cut to 10 bytes; SYCATA_NM below is cut to 15.
        mstrSQL = mstrSQL & "  ,TANINM = '" & Replace(Fncバイトカット(Item.strTANINM, 10), "'", "''") & "'"

        mstrSQL = mstrSQL & "  ,OPEN1 = '" & Replace(Fncバイトカット(Item.strOPEN1, 10), "'", "''") & "'"

        mstrSQL = mstrSQL & "  ,TAXNO = " & Item.intTAXNO

        mstrSQL = mstrSQL & "  ,TAXRATE = " & Item.decTAXRATE

        mstrSQL = mstrSQL & "  ,TAXNO_D = " & Item.intTAXNO_D

        mstrSQL = mstrSQL & "  ,TAXRATE_D = " & Item.decTAXRATE_D

        mstrSQL = mstrSQL & "  ,TAXSWITCHFLAG = " & Item.intTAXSWITCHFLAG


        mstrSQL = mstrSQL & "  ,SYCATA_NM = '" & Replace(Fncバイトカット(Item.strSYCATA_NM, 15), "'", "''") & "'"

        'システム項目
        mstrSQL = mstrSQL + " ,HENDATE    = " + Format$(Now, "yyyyMMdd")
        ' KOSDATE and KOSTIME come from one read of Now.
        Dim dtmNow As Date = Now
        mstrSQL = mstrSQL + " ,KOSDATE    = " + Format$(dtmNow, "yyyyMMdd")
        mstrSQL = mstrSQL + " ,KOSTIME    = " + Format$(dtmNow, "HHmmss")
        ' Terminal number and program ID come from instance fields, so they must be set before any
        ' statement is built.
        mstrSQL = mstrSQL + " ,TNMTNO     = " & mintTNMTNO
        mstrSQL = mstrSQL + " ,PGMID      = '" & mstrPGMID & "'"

        ' The row is found by company, order date, store and sequence from the shared key, plus
        ' the line's own GYO. A row that is already logically deleted matches nothing.
        ' ExecuteNonQuery does not fail on zero affected rows, so the write still reports True.
        mstrSQL = mstrSQL & " WHERE "
        mstrSQL = mstrSQL + "       KAISYA = " & mintKaisya
        mstrSQL = mstrSQL + "   AND S_DATE = " & mudtKey.intS_DATE
        mstrSQL = mstrSQL + "   AND TENPO  = " & mudtKey.intTENPO
        mstrSQL = mstrSQL + "   AND SEQ    = " & mudtKey.intSEQ
        mstrSQL = mstrSQL + "   AND GYO    = " & Item.intGYO

        mstrSQL = mstrSQL + "   AND DELDATE= 0 "

    End Sub


    ''' ----------------------------------------------------------------
    ''' <summary>
    '''     DELETE文のSQL文を作成 </summary>
    ''' <param name="Item">
    '''     検索キー </param>
    ''' <remarks>
    ''' </remarks>
    Private Sub subMakeSQL_Delete_M(ByVal blnGYO_Delete As Boolean, ByVal intLine As Integer)
        ' Resolves a line index to mudtM(intLine) and hands it to the overload that takes the
        ' record.
        Call subMakeSQL_Delete_M(blnGYO_Delete, mudtM(intLine))
    End Sub
    ''' <summary>
    ''' Marks rows deleted by stamping DELDATE with the current date instead of removing them. The
    ''' same audit columns as the update are refreshed.
    ''' </summary>
    Private Sub subMakeSQL_Delete_M(ByVal blnGYO_Delete As Boolean, ByVal Item As Data_M)
        mstrSQL = " UPDATE JYTZM SET "
        mstrSQL = mstrSQL + "  DELDATE    = " + Format$(Now, "yyyyMMdd")
        Dim dtmNow As Date = Now
        mstrSQL = mstrSQL + " ,KOSDATE    = " + Format$(dtmNow, "yyyyMMdd")
        mstrSQL = mstrSQL + " ,KOSTIME    = " + Format$(dtmNow, "HHmmss")
        mstrSQL = mstrSQL + " ,TNMTNO     = " & mintTNMTNO
        mstrSQL = mstrSQL + " ,PGMID      = '" & mstrPGMID & "'"

        mstrSQL = mstrSQL & " WHERE "
        mstrSQL = mstrSQL + "       KAISYA = " & mintKaisya
        mstrSQL = mstrSQL + "   AND S_DATE = " & mudtKey.intS_DATE
        ' The store condition is added only when TENPO is above 0. With 0 or a negative value the
        ' statement covers every store for that date and sequence.
        If mudtKey.intTENPO > 0 Then
            mstrSQL = mstrSQL + "   AND TENPO  = " & mudtKey.intTENPO
        End If
        mstrSQL = mstrSQL + "   AND SEQ    = " & mudtKey.intSEQ
        ' When blnGYO_Delete is False, Item is not used, and every still-live line of the order is
        ' marked deleted.
        If blnGYO_Delete Then
            mstrSQL = mstrSQL + "  AND GYO  = " & Item.intGYO
        End If
        mstrSQL = mstrSQL + "  AND DELDATE  = 0 "
    End Sub

    ''' ----------------------------------------------------------------
    ''' <summary>
    '''     SQL文実行(Oracle用)　戻り有り </summary>
    ''' <returns>
    '''     True  = 正常 False = 異常 </returns>
    ''' <remarks>
    ''' </remarks>
    ''' ----------------------------------------------------------------
    Private Function fncSQL_Read_Exec() As Boolean

        ' True is only the starting value; every return below sets it explicitly.
        fncSQL_Read_Exec = True

        Try
            With mcmdMate
                .CommandText = mstrSQL
                .Connection = mcnnMate
            End With

            ' The reader stays open in mdrdMate for the caller to read and close. HasRows gives
            ' True when at least one row came back and False on an empty result. An error also
            ' returns False, so False alone does not tell the two apart.
            mdrdMate = mcmdMate.ExecuteReader

            If mdrdMate.HasRows Then
                fncSQL_Read_Exec = True
            Else
                fncSQL_Read_Exec = False
            End If

            Exit Function

        Catch objException As Exception
            'WSデータベースエラー
            mobjcommDB.psbログ出力ERR(C_PGMID, mstrSQL, Nothing)

            Return False

        End Try

    End Function


    ''' ----------------------------------------------------------------
    ''' <summary>
    '''     SQL文実行(Oracle用)　戻り無し </summary>
    ''' <returns>
    '''     True  = 正常 False = 異常 </returns>
    ''' <remarks>
    '''     コメントテーブル用 </remarks>
    ''' ----------------------------------------------------------------
    Public Function FncSQL_Write_Exec_No() As Boolean

        Try
            ' Binds the command to mtrnOracle so the write joins the open transaction; committing
            ' is left to the caller.
            mcmdMate.Transaction = mtrnOracle
            With mcmdMate
                .CommandType = CommandType.Text
                .Connection = mcnnMate
                .CommandText = mstrSQL
            End With

            mcmdMate.ExecuteNonQuery()
            FncSQL_Write_Exec_No = True

            Exit Function

        Catch ex As Exception
            ' A failure rolls back the whole transaction, undoing earlier writes made in it. By
            ' the time False is returned, mtrnOracle has already been rolled back.
            mtrnOracle.Rollback()
            'WSデータベースエラー
            mobjcommDB.psbログ出力ERR(C_PGMID, mstrSQL, Nothing)
            FncSQL_Write_Exec_No = False
            Exit Function
        End Try

    End Function


    ''' ----------------------------------------------------------------
    ''' <summary>
    '''     SQL文実行(Oracle用)　戻り有り </summary>
    ''' <returns>
    '''     0  = 存在しない
    '''     >0 = 存在する
    '''    -1  = 異常 </returns>
    ''' <remarks>
    '''     訂正・取消用 </remarks>
    ''' ----------------------------------------------------------------
    Public Function FncSQL_DataTable_EXEC(ByVal strSQL As String, ByRef dtbJYTZM As DataTable) As Integer
        ' The table is emptied first so the returned count reflects only this query. It is cleared
        ' again after the reader opens, and on error the table stays empty.
        dtbJYTZM.Clear()
        Try
            With mcmdMate
                .CommandText = strSQL
                .Connection = mcnnMate
            End With
            mdrdMate = mcmdMate.ExecuteReader
            dtbJYTZM.Clear()
            ' OverwriteChanges replaces both current and original values of rows loaded into the
            ' table.
            dtbJYTZM.Load(mdrdMate, LoadOption.OverwriteChanges)
            FncSQL_DataTable_EXEC = dtbJYTZM.Rows.Count
        Catch objException As Exception
            'WSデータベースエラー
            mobjcommDB.psbログ出力ERR(C_PGMID, strSQL, Nothing)
            FncSQL_DataTable_EXEC = -1
        End Try
        ' The reader is closed on both the success and the error path whenever mdrdMate holds one.
        If Not (mdrdMate Is Nothing) Then mdrdMate.Close()
    End Function
    ''' <summary>
    ''' Unlike FncSQL_DataTable_EXEC, this does not clear the table, and it loads with
    ''' PreserveChanges. It returns the table's total row count, not just the new rows. With no
    ''' primary key, 3 existing rows plus 2 fetched gives 5. On error it returns -1.
    ''' </summary>
    Public Function FncSQL_DataTable_EXEC_ADD(ByVal strSQL As String, ByRef dtbJYTZM As DataTable) As Integer
        Try
            With mcmdMate
                .CommandText = strSQL
                .Connection = mcnnMate
            End With
            mdrdMate = mcmdMate.ExecuteReader
            dtbJYTZM.Load(mdrdMate, LoadOption.PreserveChanges)
            FncSQL_DataTable_EXEC_ADD = dtbJYTZM.Rows.Count
        Catch objException As Exception
            'WSデータベースエラー
            mobjcommDB.psbログ出力ERR(C_PGMID, strSQL, Nothing)
            FncSQL_DataTable_EXEC_ADD = -1
        End Try
        If Not (mdrdMate Is Nothing) Then mdrdMate.Close()
    End Function
    ''' ----------------------------------------------------------------
    ''' <summary>
    '''     JYTZMの登録処理 </summary>
    ''' <returns>
    '''     True  = 正常 False = 異常 </returns>
    ''' <remarks>
    '''     新規登録。B系統用 </remarks>
    ''' ----------------------------------------------------------------
    Public Function FncJYTZM_Insert_Syori_Main() As Boolean

        FncJYTZM_Insert_Syori_Main = True

        Dim intLine As Integer

        ' Resets the GYO map; it holds indexes 0 to 1000, and index 0 is never filled by the loop
        ' below.
        ReDim mintudtGyo(1000)

        ' Lines run from 1 to mintM_udt_Max, and each kept line is written in order.
        For intLine = 1 To mintM_udt_Max
            ' Only lines with intchkDelete equal to 0 are inserted; the others are skipped and
            ' consume no line number.
            If mudtM(intLine).intchkDelete = 0 Then
                ' The counter continues from its current value. If mintLast_GYO is 5 and two lines
                ' are kept, they get GYO 6 and 7.
                mintLast_GYO = mintLast_GYO + 1
                ' When mblnInsertItemGyo is True, the line keeps the GYO it already has, but the
                ' counter still advances.
                If mblnInsertItemGyo = False Then
                    mudtM(intLine).intGYO = mintLast_GYO
                End If
                ' BGYO is reset to 0 on every inserted line.
                mudtM(intLine).intBGYO = 0
                If FncJYTZM_Insert_SUB(intLine) Then

                Else
                    FncJYTZM_Insert_Syori_Main = False
                    ' The first failed write stops the loop. The transaction has already been
                    ' rolled back inside FncSQL_Write_Exec_No, so later lines are not attempted.
                    Exit For
                End If
            Else

            End If

        Next

        If FncJYTZM_Insert_Syori_Main = True Then
            ' Logged only when every kept line was written. mintIns_Co is not reset in this
            ' method, so it counts all successful inserts since it was last cleared elsewhere.
            mobjcommDB.psbログ出力("clsJYTZM ,受注登録  ,受注日付 : " & Format(mudtKey.intS_DATE, "0000/00/00") & " ,受注店舗 : " & mudtKey.intTENPO & " ,受注連番 : " & mudtKey.intSEQ & " ,担当者 : " & Format(mlngTANTO, "#############0") & " ," & mintIns_Co & "件追加登録しました。")
        End If

    End Function


    ''' ----------------------------------------------------------------
    ''' <summary>
    '''     JYTZM_D,M,Cの登録処理 </summary>
    ''' <param name="intLine">
    '''     行カウント </param>
    ''' <returns>
    '''     True  = 正常 False = 異常 </returns>
    ''' <remarks>
    '''     新規登録。B系統用 </remarks>
    ''' ----------------------------------------------------------------
    Private Function FncJYTZM_Insert_SUB(ByVal intLine As Integer) As Boolean

        ' True unless the write below fails. The SQL is built into mstrSQL right before
        ' FncSQL_Write_Exec_No runs it.
        FncJYTZM_Insert_SUB = True

        '----------------------------------------------------
        'JYTZM登録
        '----------------------------------------------------
        Call subMakeSQL_Insert_M(mudtM(intLine))

        If FncSQL_Write_Exec_No() = True Then
            ' On success, the line's GYO is recorded at the same index in mintudtGyo and the
            ' insert count goes up by one.
            mintudtGyo(intLine) = mudtM(intLine).intGYO
            mintIns_Co = mintIns_Co + 1
        Else
            FncJYTZM_Insert_SUB = False
        End If

    End Function

End Class
