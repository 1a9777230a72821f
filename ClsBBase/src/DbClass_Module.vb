' Loads per-field print layout settings for one print, identified by a class name and a print
' name, from the TA_STAMPE table or, when that query returns no rows, from an XML file under
' APPLICATION_DBPATH. The constructor picks the source: table rows are kept in drCOLL keyed by
' field name, and otherwise an XML_Table is opened and its columns are ensured. Callers then pass
' each field's default layout to CaptureValue, which returns stored values where they exist and
' fills in or inserts defaults where they don't. Close must be called last so that the XML file,
' when used, is written back.
Imports ClsB_Base
Imports System.IO


Public Class DbClass_Module

    ''' <summary>
    ''' Cleared by the constructor when the existence query on TA_STAMPE yields 0; when False, Close
    ''' skips writing the XML and CaptureValue inserts missing fields into TA_STAMPE instead.
    ''' </summary>
    Public SettingsByXML As Boolean = True

    Public ClassName As String = ""

    ''' <summary>
    ''' Holds the print name (NameOfPrint), used as the NAMEOFPRINT value on insert and checked for
    ''' "_DETAIL" before the first-insert message.
    ''' </summary>
    Dim TableName As String = ""
    Dim FileName As String = ""

    ''' <summary>
    ''' Set only when the table query returned no rows; stays Nothing whenever settings came from
    ''' TA_STAMPE, which is how CaptureValue and GetListPK tell the two sources apart.
    ''' </summary>
    Dim oXML As XML_Table = Nothing

    ''' <summary>
    ''' Set True by SetDef whenever a missing column value was filled with a default.
    ''' </summary>
    Dim bAggiornataTabella As Boolean

    Public FoundSettings As Boolean = False
    ' mappa Differenze dalla prima coll
    Dim drCOLL As New Collection()

    Dim CurrentDataRow As DbClass_Module_Struct
    ''' <summary>
    ''' Counts table rows read in the constructor, then is bumped after each insert in CaptureValue,
    ''' so the first-insert message can appear at most once per instance.
    ''' </summary>
    Dim NRecordTrovati As Integer = 0


    Public Sub New(Optional ByVal FName As String = "DBClass", Optional ByVal NameOfPrint As String = "Base")

        Me.ClassName = FName

        TableName = NameOfPrint

        ' For example FName "Fattura" gives APPLICATION_DBPATH\Fattura.XML; the file name depends
        ' only on FName, while NameOfPrint selects the table inside it.
        FileName = APPLICATION_DBPATH + "\" + FName + ".XML"

        Dim okDb As Boolean = False
        Try

            ClearCollection(drCOLL)

            Dim sSQL As String = "SELECT * FROM TA_STAMPE" & _
            " WHERE FNAME = " & CSQL(FName, ConvSQL.CHAR_CV) & _
            " AND NAMEOFPRINT = " & CSQL(NameOfPrint, ConvSQL.CHAR_CV)

            ' A zero result here is the only thing that turns off SettingsByXML; any other value
            ' leaves it True.
            Dim esito3 As Integer = CInt(ExecuteSQL(sSQL, Nothing, "", Nothing, True))

            If esito3 = 0 Then

                ' Tabella errata o non presente
                SettingsByXML = False

            Else
                ' ok presente

            End If


            Dim dr As DataRow

            Dim bNext As Boolean = True
            NRecordTrovati = 0
            Dim oDbMas As New DBMaster
            oDbMas.Open("", Nothing, sSQL)
            ' Every matching row is kept as a DataRow keyed by FIELDNAME; Collection keys are
            ' case-insensitive, and a second row with an equal key makes Add throw, which is
            ' swallowed, so the first row wins.
            Do While oDbMas.Read

                ' Se legge almeno un campo allora è Ok e non deve leggere l'Xml
                FoundSettings = True

                okDb = True
                ' Incremento n° di record trovati
                NRecordTrovati = NRecordTrovati + 1

                Dim FieldDefault As String = Conv(oDbMas.FieldValue("FIELDNAME"), VariantType.String)
                dr = oDbMas.GetDataRow

                Try

                    ' salvo la chiave del campo logico con l'ID di report
                    drCOLL.Add(dr, FieldDefault)
                Catch ex As Exception
                End Try

            Loop
            oDbMas.Close()
            oDbMas = Nothing

        Catch ex As Exception
        End Try

        ' Once any table row is found, the XML file is never opened, so oXML stays Nothing for the
        ' life of the object.
        If okDb = True Then
            Exit Sub
        End If

        Try


            ' FoundSettings is raised only when the XML file already exists; a missing file leaves
            ' it False, since the table query returned no rows either.
            If Not IO.IOExist(FileName) = True Then

                ' Lascio a False perchè la tabella DB è installata ma non ha record in testata

            Else

                ' Visto che non ho trovato le impostazioni sul DB
                ' forzo la digitalizzazione
                FoundSettings = True

            End If


            oXML = New XML_Table(FileName, NameOfPrint)

            ' A damaged file is reported and copied aside with a .ROV suffix before the columns
            ' below are recreated, so the original content survives for inspection.
            If oXML.XmlError = True Then

                Dim FileError As String = FileName + ".ROV"
                Dim oerr As New Errore
                oerr.ManagedInternalError("", Me.GetType.ToString, 1, _
                "Il File " & FileName & " è danneggiato e sarà ricostruito con i dati di impostazione predefinita. Il file danneggiato sarà salvato in " & FileError)

                ' Visto che il file è corrotto me lo salvo
                IO.IOFileCopy(FileName, FileError, True)

            End If

            ' creo struttura aggiornata
            oXML.CreateColumn("FieldName", Nothing, True)
            ' CreateColumn is called on every load so that files written with fewer columns gain
            ' the current ones; columns with no type argument are left to XML_Table's default.
            oXML.CreateColumn("DescFieldName")
            oXML.CreateColumn("POSX_IN", Type.GetType("System.Single"))
            oXML.CreateColumn("POSY_IN", Type.GetType("System.Single"))
            oXML.CreateColumn("POSX_END", Type.GetType("System.Single"))
            oXML.CreateColumn("POSY_END", Type.GetType("System.Single"))
            oXML.CreateColumn("Length", Type.GetType("System.Int16"))
            oXML.CreateColumn("Type", Type.GetType("System.Int16"))
            oXML.CreateColumn("Page", Type.GetType("System.Int16"))
            oXML.CreateColumn("Lines", Type.GetType("System.Int16"))
            oXML.CreateColumn("Interlinea", Type.GetType("System.Single"))
            oXML.CreateColumn("PrintLine", Type.GetType("System.Boolean"))
            oXML.CreateColumn("Bold", Type.GetType("System.Boolean"))
            oXML.CreateColumn("FontName")
            oXML.CreateColumn("FontSize", Type.GetType("System.Single"))
            oXML.CreateColumn("PrintHeader", Type.GetType("System.Boolean"))
            oXML.CreateColumn("Header_Bold", Type.GetType("System.Boolean"))
            oXML.CreateColumn("Header_FontName")
            oXML.CreateColumn("Header_FontSize", Type.GetType("System.Single"))
            oXML.CreateColumn("Header_Color")
            oXML.CreateColumn("Color")
            oXML.CreateColumn("ViewZero", Type.GetType("System.Boolean"))
            oXML.CreateColumn("Interlinea", Type.GetType("System.Single"))

        Catch ex As Exception
            Dim i As String = ""
        End Try

    End Sub
    Public Sub Close()

        Try

            ' Only the XML source is persisted here; table rows were written by CaptureValue as
            ' each field was captured.
            If SettingsByXML = True Then

                If oXML Is Nothing = False Then

                    oXML.Write()

                    oXML.Close()

                End If

            Else


            End If

        Catch ex As Exception

        End Try

    End Sub
    ''' <summary>
    ''' Returns the field's layout: each member takes the stored value when the row has one,
    ''' otherwise keeps the caller's default, which is also written into the row. Returns Nothing if
    ''' an unexpected error escapes the inner blocks.
    ''' </summary>
    Public Function CaptureValue(ByVal DefaultValues As DbClass_Module_Struct, _
   Optional ByVal TIPOCLASSE_INCLUDICAMPILOGO As String = "", _
        Optional ByVal NomeFileXML_Default As String = "") As DbClass_Module_Struct


        ' Dichiaro Campo senza spazi
        DefaultValues.FieldName = DefaultValues.FieldName.Trim

        Dim RtnDTO As DbClass_Module_Struct = DefaultValues

        Try


            Dim dr As DataRow = Nothing
            Dim foundDr As Boolean = False
            Try

                ' Indexing a Collection by a missing key throws, so foundDr stays False when the
                ' field has no table row.
                dr = CType(drCOLL(DefaultValues.FieldName), DataRow)

                foundDr = True
            Catch ex As Exception

            End Try


            ' With the XML source this adds a new row keyed by the field name; with the table
            ' source and a missing field, dr stays Nothing, every SetDef below fails quietly and
            ' the defaults pass through unchanged.
            If foundDr = False Then
                If Not oXML Is Nothing = True Then

                    dr = oXML.InsertRow("FieldName", DefaultValues.FieldName)
                End If

            Else

                ' MEMO !! L'applicazione può andare in crash sui campi di testo se 
                ' non si controlla che i dati siano conformi al campo

            End If

            ' controllo e verifica informazioni
            Me.SetDef("DescFieldName", DefaultValues.DescFieldName, dr)

            ' SetDef takes the member ByRef, so DefaultValues is updated in place with any stored
            ' value; the checks further down therefore see stored positions, not just the caller's
            ' defaults.
            Me.SetDef("Type", DefaultValues.Type, dr)
            Me.SetDef("POSX_IN", DefaultValues.POSX_IN, dr)
            Me.SetDef("POSY_IN", DefaultValues.POSY_IN, dr)
            Me.SetDef("POSX_END", DefaultValues.POSX_END, dr)
            Me.SetDef("POSY_END", DefaultValues.POSY_END, dr)
            Me.SetDef("Length", DefaultValues.Length, dr)
            Me.SetDef("Page", DefaultValues.Page, dr)
            Me.SetDef("Lines", DefaultValues.Lines, dr)
            Me.SetDef("Interlinea", DefaultValues.Interlinea, dr)


            Me.SetDef("PrintLine", DefaultValues.PrintLine, dr)
            Me.SetDef("Bold", DefaultValues.Bold, dr)
            Me.SetDef("FontName", DefaultValues.FontName, dr)
            Me.SetDef("FontSize", DefaultValues.FontSize, dr)
            Me.SetDef("Color", DefaultValues.Color, dr)
            Me.SetDef("ViewZero", DefaultValues.ViewZero, dr)

            Me.SetDef("PrintHeader", DefaultValues.PrintHeader, dr)
            Me.SetDef("Header_Bold", DefaultValues.Header_Bold, dr)
            Me.SetDef("Header_FontName", DefaultValues.Header_FontName, dr)
            Me.SetDef("Header_FontSize", DefaultValues.Header_FontSize, dr)

            Me.SetDef("Header_Color", DefaultValues.Header_Color, dr)


            ' caso particolare del LOGO, non devo inserirlo se non ha un valore valido
            If DefaultValues.POSX_IN = 0 And DefaultValues.POSY_IN = 0 Then

                ' Reached only when both start coordinates are 0, e.g. POSX_IN = 0 and POSY_IN =
                ' 0. Under "DOCUMENTIGEA", only VAR.COMPANY and COLL.ANAG_MITTENTE return early;
                ' under any other class type, only a description of LOGO does. Either way, the
                ' early return skips just the TA_STAMPE insert below.
                Select Case TIPOCLASSE_INCLUDICAMPILOGO

                    Case "DOCUMENTIGEA"

                        Select Case UCase(DefaultValues.FieldName)
                                ' il logo non deve essere stampato se non presente
                            Case "VAR.COMPANY", _
                                  "COLL.ANAG_MITTENTE"

                                ' SE sono qua NON DEVO FARE NULLA xke non ci sono cordinate definite dall'utente!
                                ' quindi devo uscire senza fare il DB inser
                                ' questo tipo di lavoro evita di inserire una riga di campi vuoti !!!
                                Return DefaultValues

                            Case Else


                        End Select

                    Case Else

                        Select Case UCase(DefaultValues.DescFieldName)

                            Case "LOGO"
                                Return DefaultValues
                            Case Else


                        End Select

                End Select

            End If

            ' controllo caso in cui non sia digitalizzato un record
            ' quindi lo inserisco per avere un db completo delle impostazioni di stampa
            ' in dbad, siccome le impostazioni di stampa sono Unico_Nome, controllo prima se già presente il campo

            Try


                ' Inserting happens only for the table source and only for a field with no
                ' existing row, so each field name is written to TA_STAMPE at most once per
                ' instance.
                If Me.SettingsByXML = False Then


                    If foundDr = False Then


                        Dim sqlInsert As String = "INSERT INTO TA_STAMPE (FNAME, NAMEOFPRINT, FIELDNAME, DESCFIELDNAME, "
                        sqlInsert += "TYPE, POSX_IN, POSY_IN, POSX_END, POSY_END, LENGTH, PAGE, LINES, "
                        sqlInsert += "PRINTLINE, BOLD, FONTNAME, FONTSIZE, COLOR, VIEWZERO, "
                        sqlInsert += "PRINTHEADER, HEADER_BOLD, HEADER_FONTNAME, HEADER_FONTSIZE, HEADER_COLOR, INTERLINEA"
                        sqlInsert += ") VALUES ("
                        sqlInsert += CSQL(Me.ClassName, ConvSQL.CHAR_CV) + ", "
                        sqlInsert += CSQL(Me.TableName, ConvSQL.CHAR_CV) + ", "
                        sqlInsert += CSQL(DefaultValues.FieldName, ConvSQL.CHAR_CV) + ", "
                        sqlInsert += CSQL(DefaultValues.DescFieldName, ConvSQL.CHAR_CV) + ", "
                        sqlInsert += CSQL(DefaultValues.Type, ConvSQL.INTEGER_CV) + ", "
                        sqlInsert += CSQL(DefaultValues.POSX_IN, ConvSQL.SINGLE_CV) + ", "
                        sqlInsert += CSQL(DefaultValues.POSY_IN, ConvSQL.SINGLE_CV) + ", "
                        sqlInsert += CSQL(DefaultValues.POSX_END, ConvSQL.SINGLE_CV) + ", "
                        sqlInsert += CSQL(DefaultValues.POSY_END, ConvSQL.SINGLE_CV) + ", "
                        sqlInsert += CSQL(DefaultValues.Length, ConvSQL.INTEGER_CV) + ", "
                        ' Each value goes through CSQL with a conversion kind matching its column,
                        ' and text values go through CHAR_CV, before being concatenated into the
                        ' statement.
                        sqlInsert += CSQL(DefaultValues.Page, ConvSQL.SINGLE_CV) + ", "
                        sqlInsert += CSQL(DefaultValues.Lines, ConvSQL.INTEGER_CV) + ", "
                        sqlInsert += CSQL(DefaultValues.PrintLine, ConvSQL.BOOL_CV) + ", "
                        sqlInsert += CSQL(DefaultValues.Bold, ConvSQL.BOOL_CV) + ", "
                        sqlInsert += CSQL(DefaultValues.FontName, ConvSQL.CHAR_CV) + ", "
                        sqlInsert += CSQL(DefaultValues.FontSize, ConvSQL.SINGLE_CV) + ", "
                        sqlInsert += CSQL(DefaultValues.Color, ConvSQL.CHAR_CV) + ", "
                        sqlInsert += CSQL(DefaultValues.ViewZero, ConvSQL.BOOL_CV) + ", "
                        sqlInsert += CSQL(DefaultValues.PrintHeader, ConvSQL.BOOL_CV) + ", "
                        sqlInsert += CSQL(DefaultValues.Header_Bold, ConvSQL.BOOL_CV) + ", "
                        sqlInsert += CSQL(DefaultValues.Header_FontName, ConvSQL.CHAR_CV) + ", "
                        sqlInsert += CSQL(DefaultValues.Header_FontSize, ConvSQL.SINGLE_CV) + ", "
                        sqlInsert += CSQL(DefaultValues.Header_Color, ConvSQL.CHAR_CV) + ", "
                        sqlInsert += CSQL(DefaultValues.Interlinea, ConvSQL.SINGLE_CV) + ") "
                        ExecuteSQL(sqlInsert)

                        ' NRecordTrovati is 0 only when the constructor found no table rows and
                        ' nothing has been inserted yet, so the message marks the first field of a
                        ' brand-new layout.
                        If NRecordTrovati = 0 Then
                            ' Se il numero dei record è uguale a 0 allora visualizzo il messaggio

                            If InStr(TableName, "_DETAIL") = 0 Then

                                ' Detail prints (TableName containing "_DETAIL") and web projects
                                ' never show this message.
                                If Not IsWebProject() Then
                                    Dim strMsgDefault As String = Traduci("Sta per essere creata la configurazione predefinita della stampa") & vbNewLine & _
                                        Traduci("Questa operazione potrebbe richiedere diversi secondi") + vbNewLine + _
                                    "La disposizione potrà poi essere personalizzata con la funzione 'Impostazioni di Stampa'" & vbNewLine

                                    ' The note about NomeFileXML_Default is appended only when
                                    ' that path is non-empty and the file exists.
                                    If NomeFileXML_Default <> "" Then
                                        If IO.IOExist(NomeFileXML_Default) Then
                                            strMsgDefault += vbNewLine + Traduci("Attenzione !!") & " " _
                                                                       + Traduci("Le impostazioni di base saranno ricavate da") & " " & vbNewLine _
                                                                       + NomeFileXML_Default + vbNewLine _
                                                                       + Traduci("Il contenuto dell'XML ha priorità sulla configurazione delle impostazioni del Logo")


                                        End If
                                    End If

                                    Messaggio(strMsgDefault)
                                End If


                            End If
                        End If
                        ' Incremented even when no message was shown, which keeps later inserts in
                        ' this instance from showing it.
                        NRecordTrovati += 1

                    End If

                End If

            Catch ex As Exception

            End Try
            Return DefaultValues

        Catch ex As Exception

            Dim oErr As New Errore
            ' Reached only by exceptions outside the inner Try blocks, such as a Nothing FieldName
            ' failing on Trim.
            oErr.UnExpectedError(ErrInt.DbInsertFailed)

            Return Nothing
        End Try


    End Function
#Region "XML GESTIONE"

    ''' <summary>
    ''' Either fills an empty column from DefaultValue and returns True, or copies the stored value
    ''' back into DefaultValue and returns False. When dr is Nothing or the column doesn't exist,
    ''' the exception is caught and False is returned with DefaultValue untouched.
    ''' </summary>
    Private Function SetDef(ByVal FN As String, ByRef DefaultValue As Object, ByVal dr As DataRow) As Boolean

        Try

            ' An empty column (Nothing or DBNull) is what marks a value as not yet configured.
            If dr(FN) Is Nothing = True Or IsDBNull(dr(FN)) = True Then
                dr(FN) = DefaultValue
                bAggiornataTabella = True
                Return True
            Else
                ' se trovo il valore assegno la variabile
                DefaultValue = dr(FN)
                Return False
            End If

        Catch ex As Exception
            Return False
        End Try


    End Function
#End Region


    Public Function GetFileName() As String
        Return FileName
    End Function
    ''' <summary>
    ''' Returns the field names of the current source; with the XML source the call goes to
    ''' XML_Table.GetListPK using the given name.
    ''' </summary>
    Public Function GetListPK(ByVal TableName As String) As String()

        If Me.oXML Is Nothing = False Then
            Return oXML.GetListPK(TableName)
        Else

            ' VB sizes the array by its upper bound, so with 3 rows it has 4 slots: index 0 stays
            ' Nothing and the names fill 1 to 3.
            Dim VettPk(Me.drCOLL.Count) As String
            Dim q As Integer = 0
            Dim dr As DataRow
            For Each dr In Me.drCOLL

                q = q + 1
                VettPk(q) = dr("FieldName")

            Next

            Return VettPk

        End If
    End Function

    ''' <summary>
    ''' Counts only the table rows kept in drCOLL; with the XML source it returns 0, since drCOLL is
    ''' never filled on that path.
    ''' </summary>
    Public Function GetNRecord() As Integer
        Return Me.drCOLL.Count
    End Function
End Class
