' Stores per-column display settings for a list view in an XML table, one row per column header
' with its width in Length. The constructor opens the file for a form and list name, moves a
' damaged file aside, and declares the columns. CaptureValue and UpdateValue read or change rows
' through oXML. Saving to disk happens through SalvaImpostazioni, and Close releases the table.
Imports System.Xml
Imports System.Xml.Serialization
Imports System.IO
Imports System.Data

Public Class ListView_Module


    Private FileName As String = ""
    Private TableName As String = ""

    Private oXML As XML_Table
    Private bAggiornataTabella As Boolean
    Private CurrentDataRow As ListView_Module_Struct

    Public Sub New(Optional ByVal FormName As String = "Form", Optional ByVal NameOfListView As String = "Base")
        Dim Buff As String
        Try
            ' The file name is built from the form name: form "Main" gives
            ' <DBPATH>\Main_WpfListView.XML. Different list views of one form use the same file
            ' with different table names.
            FileName = APPLICATION_DBPATH + "\" + FormName + "_WpfListView.XML"
            TableName = NameOfListView
            oXML = New XML_Table(FileName, NameOfListView)
            ' A damaged file is kept by copying the XML and its XSD to .ROV names, and the
            ' originals are then deleted so the next load does not meet them again. This instance
            ' continues with the oXML it already has.
            If oXML.XmlError Then
                Buff = FileName & ".ROV"
                Dim Er As New Errore
                Er.ManagedInternalError("", Me.GetType.ToString, ErrInt.Generic, "Il File " & FileName & " è danneggiato e sarà rinominato in " & Buff & vbCrLf & vbCrLf & "Sarà ripristinta la configurazione standard. Se in seguito a nuova personalizzazione il problema persiste verificare di inserire solo lettere e numeri. I valori di larghezza della colonna devono essere numeri interi. Non usare punto/virgola come separatori decimali/migliaia e non usare altri caratteri speciali. ")
                IOFileCopy(FileName, Buff)
                IOFileCopy(FileName.Replace(".XML", ".XSD"), Buff.Replace(".XML", ".XSD"))
                IOKill(FileName)
                IOKill(FileName.Replace(".XML", ".XSD"))
            End If

            ' Columns are declared after loading. Header is created with the third argument set,
            ' and Length as a 16-bit integer, so widths must fit in Int16.
            oXML.CreateColumn("Header", Nothing, True)
            oXML.CreateColumn("Length", Type.GetType("System.Int16"))
        Catch ex As Exception
            ' Load failures are only reported; the constructor still completes.
            Buff = ""
            Dim ErC As New Errore
            ErC.ManagedInternalError("", Me.GetType.ToString, ErrInt.Generic, "Impossibile caricare il file " & FileName & vbCrLf & vbCrLf & ex.Message)
        End Try

    End Sub
    ''' <summary>
    ''' Errors while closing are ignored.
    ''' </summary>
    Public Sub Close()
        Try
            oXML.Close()
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Writes the table to disk. ShowMsgOK only controls the confirmation message, and a failure
    ''' shows a short notice instead of throwing.
    ''' </summary>
    Public Sub SalvaImpostazioni(Optional ShowMsgOK As Boolean = True)
        Try

            oXML.Write()
            If ShowMsgOK Then
                Dim Str As String = "L'impostazione delle dimensioni delle colonne sono state salvate" & vbCrLf
                Str &= vbCrLf
                Str &= "Per evitare errori involontari non si può chiudere o ridurre troppo una colonna" & vbCrLf
                Str &= "Se si desidera questo, usare la funzione 'Gestione Impostazioni'" & vbCrLf
                Messaggio(Str)
            End If
        Catch ex As Exception
            Messaggio("Impostazioni non salvate")
        End Try
    End Sub

    Public Function CaptureValue(ByVal DefaultValues As ListView_Module_Struct, Optional ByVal TIPOCLASSE_INCLUDICAMPILOGO As String = "") As ListView_Module_Struct
        ' Trimming makes headers that differ only in surrounding spaces share one row.
        DefaultValues.Header = DefaultValues.Header.Trim

        Try
            Dim DRbuff As DataRow

            DRbuff = oXML.InsertRow("Header", DefaultValues.Header)
            ' SetDef keeps a Length already stored for this header and passes it back into
            ' DefaultValues through its ByRef argument. Only a missing or DBNull value is filled
            ' with the default. Example: stored 120 and default 80 give a returned Length of 120.
            SetDef("Length", DefaultValues.Length, DRbuff)

            CaptureValue = DefaultValues
        Catch ex As Exception
            Dim Err As New Errore
            Err.UnExpectedError(ErrInt.DbInsertFailed)
            ' On failure the error is reported and Nothing is returned.
            CaptureValue = Nothing
        End Try
    End Function
    Public Function UpdateValue(ByVal DefaultValues As ListView_Module_Struct) As ListView_Module_Struct
        DefaultValues.Header = DefaultValues.Header.Trim

        Try
            Dim DRbuff As DataRow

            DRbuff = oXML.InsertRow("Header", DefaultValues.Header)
            ' Unlike CaptureValue, the given Length always overwrites the stored one.
            UpdDef("Length", DefaultValues.Length, DRbuff)

            UpdateValue = DefaultValues
        Catch ex As Exception
            Dim Err As New Errore
            Err.UnExpectedError(ErrInt.DbInsertFailed)
            UpdateValue = Nothing
        End Try
    End Function

    Private Function UpdDef(ByVal FN As String, ByRef NewValue As Object, ByVal dr As System.Data.DataRow) As Boolean
        Try
            dr(FN) = NewValue
        Catch ex As Exception
            UpdDef = False
        End Try

    End Function
    Private Function SetDef(ByVal FN As String, ByRef DefaultValue As Object, ByVal dr As System.Data.DataRow) As Boolean
        Try

            ' A missing or DBNull field counts as unset: it receives the default and the table is
            ' marked as changed. Otherwise the stored value flows back to the caller.
            If dr(FN) Is Nothing Or IsDBNull(dr(FN)) Then
                dr(FN) = DefaultValue
                bAggiornataTabella = True
                SetDef = True
            Else
                DefaultValue = dr(FN)
                SetDef = False
            End If
        Catch ex As Exception
            SetDef = False
        End Try

    End Function


    Public Function GetFileName() As String
        Return FileName
    End Function
    Public Function GetTableName() As String
        Return TableName
    End Function
    Public Function GetListPK(ByVal TableName As String) As String()
        Return oXML.GetListPK(TableName)
    End Function
    ''' <summary>
    ''' Checks the disk for the XML file, not whether the table holds rows.
    ''' </summary>
    Public Function FileAlreadyExist() As Boolean
        If IOExist(GetFileName()) Then
            Return True
        Else
            Return False
        End If
    End Function

End Class
