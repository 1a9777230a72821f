Imports ClsB_Base, LormeTo, ClsB_BaseUC
Imports System.Windows.Threading


Partial Public Class SettingsWindow
    Inherits System.Windows.Window

    ''' <summary>
    ''' This field has the window's own type and is declared WithEvents. A Handles clause that names
    ''' it reacts only to the instance currently held in the field. While the field is Nothing,
    ''' those handlers never run. Assigning a new instance detaches the handlers from the old one.
    ''' </summary>
    Friend WithEvents UTIL02_WPF As SettingsWindow

    ''' <summary>
    ''' WithEvents fields stay Nothing until assigned, so any Handles clause on them is inactive
    ''' until then. They are Friend, so other code in the same assembly can read them or replace
    ''' them. Replacing one moves its event wiring to the new control.
    ''' </summary>
    Friend WithEvents MainBorder As System.Windows.Controls.Border
    Friend WithEvents TabControl1 As System.Windows.Controls.TabControl
    ''' <summary>
    ''' CheckBox.IsChecked is a Nullable(Of Boolean), and a three-state box can hold Nothing. Test
    ''' it with = True or GetValueOrDefault rather than using it directly as a Boolean.
    ''' </summary>
    Friend WithEvents CheckBoxMaximizedWindows As System.Windows.Controls.CheckBox
    Friend WithEvents CheckBoxFontBold As System.Windows.Controls.CheckBox
    Friend WithEvents CheckBoxShadowEnabled As System.Windows.Controls.CheckBox
    Friend WithEvents CheckGBL_MSG_TOOLTIP_SHOW As System.Windows.Controls.CheckBox
    Friend WithEvents CheckLINKTABLEBTNMANAGER As System.Windows.Controls.CheckBox
    Friend WithEvents CheckELENCHI_CARICA_GRIGLIA_AUTO As System.Windows.Controls.CheckBox
    Friend WithEvents CheckCOLLECTION_MANAGER_DISABLE As System.Windows.Controls.CheckBox
    Friend WithEvents CheckBoxLISTVIEW_BTNCONFIG_HIDE As System.Windows.Controls.CheckBox
    Friend WithEvents CheckINSVELOCERIGHE_DISABLE As System.Windows.Controls.CheckBox
    Friend WithEvents CheckBoxTraduzioni As System.Windows.Controls.CheckBox
    Friend WithEvents CheckLOG_ENABLED As System.Windows.Controls.CheckBox
    Friend WithEvents CheckDB_RiscriviSempreRigheDettaglio As System.Windows.Controls.CheckBox
    Friend WithEvents CheckDB_UseCmdExperim As System.Windows.Controls.CheckBox
    Friend WithEvents CheckDB_UseTransaction As System.Windows.Controls.CheckBox
    ''' <summary>
    ''' Setting Visibility on a panel hides all of its content on screen. Each child's own
    ''' Visibility property keeps its value, so code that tests a child's Visibility sees only that
    ''' child's setting, not the panel's.
    ''' </summary>
    Friend WithEvents PanelNascondiSconti As System.Windows.Controls.WrapPanel
    Friend WithEvents CheckBoxNascondiSconto1 As System.Windows.Controls.CheckBox
    Friend WithEvents CheckBoxNascondiSconto2 As System.Windows.Controls.CheckBox
    Friend WithEvents CheckBoxNascondiSconto3 As System.Windows.Controls.CheckBox
    Friend WithEvents CheckBoxAggiornaListini_Vendita_Automatico As System.Windows.Controls.CheckBox
    Friend WithEvents CheckBoxAggiornaListini_Acquisto_Automatico As System.Windows.Controls.CheckBox
    Friend WithEvents CheckBoxListini_CaricaPrezzoDaListCom As System.Windows.Controls.CheckBox
    Friend WithEvents CheckBoxListiniScaglioni As System.Windows.Controls.CheckBox
    Friend WithEvents CheckBoxPREZZOACQ_SUINTEVENTI As System.Windows.Controls.CheckBox
    Friend WithEvents CheckBoxPromozioni As System.Windows.Controls.CheckBox
    Friend WithEvents CheckBoxProvvigioniScaglioni As System.Windows.Controls.CheckBox
    Friend WithEvents CheckBoxProvvigioni_DetraiImpSegn As System.Windows.Controls.CheckBox
    Friend WithEvents CheckBoxProvvigioni_ScadenzaDaStorico As System.Windows.Controls.CheckBox
    Friend WithEvents CheckBoxProvvigioni_1ScadenzaPerRiga As System.Windows.Controls.CheckBox
    Friend WithEvents CheckBoxGED_PREFPIVA_SUNOMEFILE As System.Windows.Controls.CheckBox
    Friend WithEvents CheckBoxTaglieColori_Cod1044 As System.Windows.Controls.CheckBox
    Friend WithEvents CheckBoxTaglieColori_BLOCCAINSERTQTA As System.Windows.Controls.CheckBox
    ''' <summary>
    ''' TextBox.Text is always a String, so this maximum arrives as text. It must be converted
    ''' before use, and an empty or non-numeric entry must be handled, because a direct CInt on such
    ''' text throws.
    ''' </summary>
    Friend WithEvents TxtTaglieColori_MaxTaglie As System.Windows.Controls.TextBox
    Friend WithEvents CheckBoxTaglieColori_StampaSuOrdini As System.Windows.Controls.CheckBox
    Friend WithEvents CheckBoxTaglieColori_StampaSuDDT As System.Windows.Controls.CheckBox
    Friend WithEvents CheckBoxTaglieColori_StampaSuFatture As System.Windows.Controls.CheckBox
    Friend WithEvents CheckBoxGestioneAnticipi As System.Windows.Controls.CheckBox
    Friend WithEvents CheckBoxLiqIVAperDATADOC_DATAUTENTE As System.Windows.Controls.CheckBox
    Friend WithEvents CheckBoxIVAXAutoTrasportatori As System.Windows.Controls.CheckBox
    Friend WithEvents CheckBoxDistintaBase As System.Windows.Controls.CheckBox
    Friend WithEvents TxtVarianteGrezzo As System.Windows.Controls.TextBox
    Friend WithEvents TxtVarianteCQ As System.Windows.Controls.TextBox
    Friend WithEvents CheckBoxSottoscorta As System.Windows.Controls.CheckBox
    Friend WithEvents CheckBoxLotti_SempreGBL_MAGAZ As System.Windows.Controls.CheckBox
    Friend WithEvents TxtLotti_Prefisso As System.Windows.Controls.TextBox
    Friend WithEvents TxtIVAAgev As System.Windows.Controls.TextBox
    Friend WithEvents TxtEURO As System.Windows.Controls.TextBox
    Friend WithEvents TxtListiniIvati As System.Windows.Controls.TextBox
    Friend WithEvents TxtMINCAR_ANAG As System.Windows.Controls.TextBox
    Friend WithEvents TxtMINCAR_MAGA As System.Windows.Controls.TextBox
    Friend WithEvents TxtMAXGGMODFATT As System.Windows.Controls.TextBox
    Friend WithEvents TxtMAXGGMODFATTFORN As System.Windows.Controls.TextBox
    ''' <summary>
    ''' TxtANJolly1 to TxtANJolly10 are ten separate fields with no index between them. Code that
    ''' treats them as a set has to name each one or build its own list from them. The same holds
    ''' for TxtMAJolly1 to TxtMAJolly10 and TxtContenitore1 to TxtContenitore5.
    ''' </summary>
    Friend WithEvents TxtANJolly1 As System.Windows.Controls.TextBox
    Friend WithEvents TxtANJolly2 As System.Windows.Controls.TextBox
    Friend WithEvents TxtANJolly3 As System.Windows.Controls.TextBox
    Friend WithEvents TxtANJolly4 As System.Windows.Controls.TextBox
    Friend WithEvents TxtANJolly5 As System.Windows.Controls.TextBox
    Friend WithEvents TxtANJolly6 As System.Windows.Controls.TextBox
    Friend WithEvents TxtANJolly7 As System.Windows.Controls.TextBox
    Friend WithEvents TxtANJolly8 As System.Windows.Controls.TextBox
    Friend WithEvents TxtANJolly9 As System.Windows.Controls.TextBox
    Friend WithEvents TxtANJolly10 As System.Windows.Controls.TextBox
    Friend WithEvents TxtMAJolly1 As System.Windows.Controls.TextBox
    Friend WithEvents TxtMAJolly2 As System.Windows.Controls.TextBox
    Friend WithEvents TxtMAJolly3 As System.Windows.Controls.TextBox
    Friend WithEvents TxtMAJolly4 As System.Windows.Controls.TextBox
    Friend WithEvents TxtMAJolly5 As System.Windows.Controls.TextBox
    Friend WithEvents TxtMAJolly6 As System.Windows.Controls.TextBox
    Friend WithEvents TxtMAJolly7 As System.Windows.Controls.TextBox
    Friend WithEvents TxtMAJolly8 As System.Windows.Controls.TextBox
    Friend WithEvents TxtMAJolly9 As System.Windows.Controls.TextBox
    Friend WithEvents TxtMAJolly10 As System.Windows.Controls.TextBox
    Friend WithEvents TxtTipoFattura_Fattura As System.Windows.Controls.TextBox
    Friend WithEvents TxtTipoFattura_NotaCredito As System.Windows.Controls.TextBox
    Friend WithEvents TxtTipoFattura_FatturaFiscale As System.Windows.Controls.TextBox
    Friend WithEvents TxtTipoFattura_RicevutaFiscale As System.Windows.Controls.TextBox
    Friend WithEvents TxtTipoFattura_RicevutaFiscale_SegueFattura As System.Windows.Controls.TextBox
    Friend WithEvents TxtTipoFattura_Scontrino As System.Windows.Controls.TextBox
    Friend WithEvents TxtTipoFattura_FatturaProforma As System.Windows.Controls.TextBox
    Friend WithEvents TxtTipoFatturaDDTForn As System.Windows.Controls.TextBox
    Friend WithEvents TxtTipoFatturaAutoFatturaEstero As System.Windows.Controls.TextBox
    Friend WithEvents TxtTipoFatturaPrefissoAutoFattura As System.Windows.Controls.TextBox
    Friend WithEvents TxtTipoOrdini_PreventivoClienti As System.Windows.Controls.TextBox
    Friend WithEvents TxtTipoOrdini_PreventivoFornitori As System.Windows.Controls.TextBox
    Friend WithEvents TxtTipoOrdini_PropostaOrdineClienti As System.Windows.Controls.TextBox
    Friend WithEvents TxtTipoOrdini_PropostaOrdineFornitori As System.Windows.Controls.TextBox
    Friend WithEvents TxtTipoOrdini_OrdineClienti As System.Windows.Controls.TextBox
    Friend WithEvents TxtTipoOrdini_OrdineFornitori As System.Windows.Controls.TextBox
    Friend WithEvents TxtContenitore1 As System.Windows.Controls.TextBox
    Friend WithEvents TxtContenitore2 As System.Windows.Controls.TextBox
    Friend WithEvents TxtContenitore3 As System.Windows.Controls.TextBox
    Friend WithEvents TxtContenitore4 As System.Windows.Controls.TextBox
    Friend WithEvents TxtContenitore5 As System.Windows.Controls.TextBox
    Friend WithEvents txtTipoDDT_Prestazione As System.Windows.Controls.TextBox
    Friend WithEvents CheckStatoOrdine_Automatico As System.Windows.Controls.CheckBox
    Friend WithEvents TxtStatoOrdine_InProduzione As System.Windows.Controls.TextBox
    Friend WithEvents TxtStatoOrdine_Pronto As System.Windows.Controls.TextBox
    Friend WithEvents TxtStatoOrdine_Evaso As System.Windows.Controls.TextBox
    Friend WithEvents TxtStatoOrdine_Sospeso As System.Windows.Controls.TextBox
    Friend WithEvents TxtTipoOrdini_OrdineCommerciale As System.Windows.Controls.TextBox
    Friend WithEvents TxtESENZ_SUFATTUREATTIVE As System.Windows.Controls.TextBox
    Friend WithEvents TxtIVAINDETR_SUFATTUREATTIVE As System.Windows.Controls.TextBox
    ''' <summary>
    ''' The amount threshold and the cost are both held as text. Compare them only after converting
    ''' to a number, because a string comparison ranks "100" below "99".
    ''' </summary>
    Friend WithEvents TxtImpoFattPerBolli As System.Windows.Controls.TextBox
    Friend WithEvents TxtCostoBollo As System.Windows.Controls.TextBox
    ''' <summary>
    ''' Percentages come in as text, like the rates above, and are converted under the same culture
    ''' rule.
    ''' </summary>
    Friend WithEvents TxtRitAcc_Perc As System.Windows.Controls.TextBox
    Friend WithEvents TxtRitAltra_Perc As System.Windows.Controls.TextBox
    Friend WithEvents BtnInsCassaProf As System.Windows.Controls.Button
    Friend WithEvents TxtCassaProf_Descri As System.Windows.Controls.TextBox
    Friend WithEvents TxtPagam_RimDir As System.Windows.Controls.TextBox
    Friend WithEvents TxtPagam_ComeConventuto As System.Windows.Controls.TextBox
    Friend WithEvents TxtPagam_Pagato As System.Windows.Controls.TextBox
    Friend WithEvents TxtPagam_ACompensazione As System.Windows.Controls.TextBox
    Friend WithEvents Txt_CodiceSIA As System.Windows.Controls.TextBox
    Friend WithEvents Txt_CUC_CBI As System.Windows.Controls.TextBox
    Friend WithEvents Txt_SEPA_IdMittente As System.Windows.Controls.TextBox
    ''' <summary>
    ''' The panel is held in its own field, separate from the box declared after it. Hiding or
    ''' disabling the panel and hiding or disabling the box are independent property changes on two
    ''' different objects.
    ''' </summary>
    Friend WithEvents PanelABIMAV As System.Windows.Controls.StackPanel
    Friend WithEvents Txt_ABIMAV As System.Windows.Controls.TextBox
    Friend WithEvents Txt_CCPostale As System.Windows.Controls.TextBox
    Friend WithEvents CheckIVAVEND_ARROTONDAMENTO_MATEMATICO As System.Windows.Controls.CheckBox
    Friend WithEvents CheckFATT_InsertBollo As System.Windows.Controls.CheckBox
    Friend WithEvents CheckVERIFICA_DATISPED As System.Windows.Controls.CheckBox
    Friend WithEvents CheckBoxAssociaCodiciCliFor As System.Windows.Controls.CheckBox
    Friend WithEvents CheckImportOrdine_Accorpa As System.Windows.Controls.CheckBox
    Friend WithEvents CheckOrdCli_AllegatoImmagini As System.Windows.Controls.CheckBox
    Friend WithEvents CheckOrdFor_AllegatoImmagini As System.Windows.Controls.CheckBox
    Friend WithEvents CheckDDT_RifOrdineInTestata As System.Windows.Controls.CheckBox
    Friend WithEvents CheckDDT_SaldoOrdine As System.Windows.Controls.CheckBox
    Friend WithEvents TxtX_INCR_STAMPA_RF As System.Windows.Controls.TextBox
    Friend WithEvents TxtY_INCR_STAMPA_RF As System.Windows.Controls.TextBox
    Friend WithEvents TxtCONDIZIONI_GENERALI_ORDINI As System.Windows.Controls.TextBox
    Friend WithEvents TxtCONDIZIONI_GENERALI_DDT As System.Windows.Controls.TextBox
    Friend WithEvents TxtCONDIZIONI_GENERALI_FATTURA As System.Windows.Controls.TextBox
    Friend WithEvents TxtNoteFattura As System.Windows.Controls.TextBox
    Friend WithEvents TxtNoteEmail As System.Windows.Controls.TextBox
    Friend WithEvents TxtMAGAZ As System.Windows.Controls.TextBox
    Friend WithEvents TxtMagazSped As System.Windows.Controls.TextBox
    Friend WithEvents TxtProdAssist As System.Windows.Controls.TextBox
    Friend WithEvents TxtRentObj As System.Windows.Controls.TextBox
    Friend WithEvents TextLuogoCaricoMerce As System.Windows.Controls.TextBox
    Friend WithEvents Txt_EAN_CifraEstensione As System.Windows.Controls.TextBox
    Friend WithEvents Txt_EAN_Azienda As System.Windows.Controls.TextBox
    Friend WithEvents PanelMAXGG_DATASCAD As System.Windows.Controls.StackPanel
    Friend WithEvents TxtMAXGG_DATASCAD As System.Windows.Controls.TextBox
    Friend WithEvents txtCausali_Vendita As System.Windows.Controls.TextBox
    Friend WithEvents txtCausali_Acquisto As System.Windows.Controls.TextBox
    Friend WithEvents txtCausali_Visione As System.Windows.Controls.TextBox
    Friend WithEvents txtCausali_Prestazione As System.Windows.Controls.TextBox
    Friend WithEvents txtCausali_Lavorazione As System.Windows.Controls.TextBox
    Friend WithEvents txtCausali_Apertura As System.Windows.Controls.TextBox
    Friend WithEvents txtCausali_Chiusura As System.Windows.Controls.TextBox
    Friend WithEvents txtCausali_DiffInv As System.Windows.Controls.TextBox
    ''' <summary>
    ''' Date fields in this window use ClsB_BaseUC.UCWPF_Date rather than a WPF DatePicker, so their
    ''' value is read through that type's own members.
    ''' </summary>
    Friend WithEvents DateTimeDataChMagaz As ClsB_BaseUC.UCWPF_Date
    Friend WithEvents TxtMASTROCLIENTE As System.Windows.Controls.TextBox
    Friend WithEvents TxtMastroFORNITORE As System.Windows.Controls.TextBox
    Friend WithEvents TxtMASTROBANCHE As System.Windows.Controls.TextBox
    Friend WithEvents TxtMASTROPORTAFOGLIO As System.Windows.Controls.TextBox
    Friend WithEvents TxTPRIMOMASTROECO As System.Windows.Controls.TextBox
    Friend WithEvents TxTMASTRO_CONTIORDINE As System.Windows.Controls.TextBox
    Friend WithEvents TxtContrVen As System.Windows.Controls.TextBox
    Friend WithEvents TxtContrAcq As System.Windows.Controls.TextBox
    Friend WithEvents TxtContoCassa As System.Windows.Controls.TextBox
    Friend WithEvents TxtCONTOCORRISPETTIVI As System.Windows.Controls.TextBox
    Friend WithEvents TxtCONTOOMAGGI As System.Windows.Controls.TextBox
    Friend WithEvents TxtCONTOSPESETRASP As System.Windows.Controls.TextBox
    Friend WithEvents LabelCONTOSPESEIMB As System.Windows.Controls.TextBlock
    Friend WithEvents TxtCONTOSPESEIMB As System.Windows.Controls.TextBox
    Friend WithEvents TxtCONTOSPESEMONTAGGIO As System.Windows.Controls.TextBox
    Friend WithEvents TxtCONTOSPESEINCASSO As System.Windows.Controls.TextBox
    Friend WithEvents TxtCONTOERARIO As System.Windows.Controls.TextBox
    Friend WithEvents TxtCONTOIVAVEND As System.Windows.Controls.TextBox
    Friend WithEvents TxtCONTOIVAACQ As System.Windows.Controls.TextBox
    Friend WithEvents TxtCONTOIVA_DIFFLIQ As System.Windows.Controls.TextBox
    Friend WithEvents TxtCONTOEFFETTIDAPRES As System.Windows.Controls.TextBox
    Friend WithEvents TxtCONTOSPESECOMMISSIONIBANCA As System.Windows.Controls.TextBox
    Friend WithEvents TxtCONTODIFFCAMBI As System.Windows.Controls.TextBox
    Friend WithEvents TxtCONTOINTERESSIPASSIVI As System.Windows.Controls.TextBox
    Friend WithEvents txtContoSPESERIST As System.Windows.Controls.TextBox
    Friend WithEvents TxtCONTORITACCVEND As System.Windows.Controls.TextBox
    Friend WithEvents TxtCONTORITACCACQ As System.Windows.Controls.TextBox
    Friend WithEvents TxtCONTORITCASSAPROF_VEND As System.Windows.Controls.TextBox
    Friend WithEvents TxtCONTORITCASSAPROF_ACQ As System.Windows.Controls.TextBox
    Friend WithEvents TextContoRateiAttivi As System.Windows.Controls.TextBox
    Friend WithEvents TextContoRateiPassivi As System.Windows.Controls.TextBox
    Friend WithEvents TextContoRiscontiAttivi As System.Windows.Controls.TextBox
    Friend WithEvents TextContoRiscontiPassivi As System.Windows.Controls.TextBox
    Friend WithEvents txtContoContributoCONAI As System.Windows.Controls.TextBox
    Friend WithEvents TextContoAbbuoniAttivi As System.Windows.Controls.TextBox
    Friend WithEvents TextContoAbbuoniPassivi As System.Windows.Controls.TextBox
    Friend WithEvents TxtCONTOPROFPERD As System.Windows.Controls.TextBox
    Friend WithEvents txtCONTOBILAPERT As System.Windows.Controls.TextBox
    Friend WithEvents txtCONTOBILCHIUS As System.Windows.Controls.TextBox
    Friend WithEvents txtCONTOUTILE_E As System.Windows.Controls.TextBox
    Friend WithEvents txtCONTOPERDITE_E As System.Windows.Controls.TextBox
    Friend WithEvents txtCONTOUTILE_EP As System.Windows.Controls.TextBox
    Friend WithEvents txtCONTOPERDITE_EP As System.Windows.Controls.TextBox
    Friend WithEvents txtCausCont_NsFatt As System.Windows.Controls.TextBox
    Friend WithEvents txtCausCont_NsAccredito As System.Windows.Controls.TextBox
    Friend WithEvents txtCausCont_Corrispettivo As System.Windows.Controls.TextBox
    Friend WithEvents txtCausCont_PrimaFattCli As System.Windows.Controls.TextBox
    Friend WithEvents txtCausCont_UltimaFattCli As System.Windows.Controls.TextBox
    Friend WithEvents txtCausCont_Giroconto As System.Windows.Controls.TextBox
    Friend WithEvents txtCausCont_Ammortamento As System.Windows.Controls.TextBox
    Friend WithEvents txtCausCont_VsFatt As System.Windows.Controls.TextBox
    Friend WithEvents txtCausCont_VsAccredito As System.Windows.Controls.TextBox
    Friend WithEvents txtCausCont_BollaDoganale As System.Windows.Controls.TextBox
    Friend WithEvents txtCausCont_AutoFatturaFor As System.Windows.Controls.TextBox
    Friend WithEvents txtCausCont_PrimaFattForn As System.Windows.Controls.TextBox
    Friend WithEvents txtCausCont_UltimaFattForn As System.Windows.Controls.TextBox
    Friend WithEvents txtCausCont_Ratei_Attivi As System.Windows.Controls.TextBox
    Friend WithEvents txtCausCont_Ratei_Passivi As System.Windows.Controls.TextBox
    Friend WithEvents txtCausCont_RIBA As System.Windows.Controls.TextBox
    Friend WithEvents txtCausCont_Insol As System.Windows.Controls.TextBox
    Friend WithEvents txtCausCont_Pagamento As System.Windows.Controls.TextBox
    Friend WithEvents txtCausCont_Incasso As System.Windows.Controls.TextBox
    Friend WithEvents txtCausCont_Apertura As System.Windows.Controls.TextBox
    Friend WithEvents txtCausCont_Chiusura As System.Windows.Controls.TextBox
    Friend WithEvents TxtSerieProt_ReverseCharge As System.Windows.Controls.TextBox
    Friend WithEvents TxtEsenzArt15 As System.Windows.Controls.TextBox
    Friend WithEvents TxtEsenzArt8c As System.Windows.Controls.TextBox
    Friend WithEvents TxtEsenzForfettario As System.Windows.Controls.TextBox
    Friend WithEvents TxtEsenzFuoriCampo As System.Windows.Controls.TextBox
    Friend WithEvents TxtOpzioneEffetti As System.Windows.Controls.TextBox
    Friend WithEvents DateTimeDataUltRegIVA As ClsB_BaseUC.UCWPF_Date
    Friend WithEvents DateTimeDataUltGiornale As ClsB_BaseUC.UCWPF_Date
    Friend WithEvents PanelNOTEESTRATTOCONTO As System.Windows.Controls.StackPanel
    Friend WithEvents TxtNOTEESTRATTOCONTO As System.Windows.Controls.TextBox
    Friend WithEvents ChkBloccoMovContStampati As System.Windows.Controls.CheckBox
    Friend WithEvents DateTimeDataBloccoContab As ClsB_BaseUC.UCWPF_Date
    Friend WithEvents DateTimeDataChContab As ClsB_BaseUC.UCWPF_Date
    ''' <summary>
    ''' Holding a TabItem in a field lets its Visibility or IsEnabled be changed as a whole. A
    ''' collapsed TabItem also drops its header from the tab strip.
    ''' </summary>
    Friend WithEvents TabListe As System.Windows.Controls.TabItem
    Friend WithEvents TxtListe_UnitaMisura As System.Windows.Controls.TextBox
    Friend WithEvents TxtListe_TipologiaAnag_Agente As System.Windows.Controls.TextBox
    Friend WithEvents TxtListe_TipologiaAnag_Vettore As System.Windows.Controls.TextBox
    Friend WithEvents TxtListe_TipologiaAnag As System.Windows.Controls.TextBox
    Friend WithEvents TxtListe_Zona As System.Windows.Controls.TextBox
    Friend WithEvents BtnRecupera1 As System.Windows.Controls.Button
    Friend WithEvents TxtListe_TipoArticolo As System.Windows.Controls.TextBox
    Friend WithEvents TxtListe_Famiglia As System.Windows.Controls.TextBox
    Friend WithEvents BtnRecupera2 As System.Windows.Controls.Button
    Friend WithEvents TxtListe_Categ As System.Windows.Controls.TextBox
    Friend WithEvents BtnRecupera3 As System.Windows.Controls.Button
    Friend WithEvents TxtListe_TipologiaConto As System.Windows.Controls.TextBox
    Friend WithEvents TxtListe_Porto As System.Windows.Controls.TextBox
    Friend WithEvents TxtListe_Resa As System.Windows.Controls.TextBox
    Friend WithEvents TxtListe_InterventiAuto As System.Windows.Controls.TextBox
    Friend WithEvents BtnRecuperaInterventiAuto As System.Windows.Controls.Button
    Friend WithEvents TxtListe_MarcheAuto As System.Windows.Controls.TextBox
    Friend WithEvents BtnRecuperaMarcheAuto As System.Windows.Controls.Button
    Friend WithEvents TxtListe_StatoOrdine As System.Windows.Controls.TextBox
    Friend WithEvents TxtListe_StatoTrasportoMerce As System.Windows.Controls.TextBox
    Friend WithEvents TxtListe_CRM_CanaleContatto As System.Windows.Controls.TextBox
    Friend WithEvents TxtListe_CRM_TipoLavorazione As System.Windows.Controls.TextBox
    Friend WithEvents PanelTCListe As System.Windows.Controls.StackPanel
    Friend WithEvents TxtListe_TC_Stagione As System.Windows.Controls.TextBox
    Friend WithEvents TxtListe_TC_Linea As System.Windows.Controls.TextBox
    Friend WithEvents TabEtichette As System.Windows.Controls.TabItem
    ''' <summary>
    ''' Label sizes, counts and margins are numeric text. A zero or negative count of labels per row
    ''' or column would produce no layout, so these need a positive whole number once converted.
    ''' </summary>
    Friend WithEvents TxtLabelWidth As System.Windows.Controls.TextBox
    Friend WithEvents TxtLabelHeight As System.Windows.Controls.TextBox
    Friend WithEvents TxtLabelPerRow As System.Windows.Controls.TextBox
    Friend WithEvents TxtLabelPerColumn As System.Windows.Controls.TextBox
    Friend WithEvents TxtLabelFirst As System.Windows.Controls.TextBox
    Friend WithEvents TxtLabelMarginTop As System.Windows.Controls.TextBox
    Friend WithEvents TxtLabelMarginLeft As System.Windows.Controls.TextBox
    Friend WithEvents TxtNChrDescrBreve As System.Windows.Controls.TextBox
    Friend WithEvents TxtBarCode_LarghezzaBarre As System.Windows.Controls.TextBox
    Friend WithEvents TxtBarCode_AltezzaBarre As System.Windows.Controls.TextBox
    ''' <summary>
    ''' Working days, hours and tolerance minutes are entered as text and must be converted before
    ''' any arithmetic. An empty box is not zero until the code maps it to zero.
    ''' </summary>
    Friend WithEvents TxtGGLAV As System.Windows.Controls.TextBox
    Friend WithEvents TxtORELAV As System.Windows.Controls.TextBox
    Friend WithEvents TxtMAXORESETT As System.Windows.Controls.TextBox
    Friend WithEvents TxtMINTOLLENT As System.Windows.Controls.TextBox
    Friend WithEvents TxtGGFERIE As System.Windows.Controls.TextBox
    Friend WithEvents TextBoxPRESCausaleReper As System.Windows.Controls.TextBox
    Friend WithEvents DateTimeGG_Patrono As ClsB_BaseUC.UCWPF_Date
    Friend WithEvents DateTimeGG_UltAcqTimb As ClsB_BaseUC.UCWPF_Date
    Friend WithEvents TxtASS_FERIE As System.Windows.Controls.TextBox
    Friend WithEvents TxtASS_PERMESSI As System.Windows.Controls.TextBox
    Friend WithEvents TxtASS_SCIOPERI As System.Windows.Controls.TextBox
    Friend WithEvents TxtASS_MALATTIA As System.Windows.Controls.TextBox
    Friend WithEvents TxtASS_MALATTIAPROF As System.Windows.Controls.TextBox
    Friend WithEvents TxtASS_INFORTUNIO As System.Windows.Controls.TextBox
    Friend WithEvents TxtASS_ASPETTATIVA100 As System.Windows.Controls.TextBox
    Friend WithEvents TxtASS_ASPETTATIVA30 As System.Windows.Controls.TextBox
    Friend WithEvents TxtASS_RECUPFERIE_AP As System.Windows.Controls.TextBox
    Friend WithEvents TxtListe_HRM_Ruoli As System.Windows.Controls.TextBox
    Friend WithEvents TxtListe_HRM_Competenza As System.Windows.Controls.TextBox
    Friend WithEvents BtnRecuperaCompetenze As System.Windows.Controls.Button
    Friend WithEvents TxtListe_HRM_Diploma As System.Windows.Controls.TextBox
    Friend WithEvents TxtListe_HRM_Laurea As System.Windows.Controls.TextBox
    Friend WithEvents TxtListe_HRM_ValLing As System.Windows.Controls.TextBox
    Friend WithEvents CheckEfattSDI_XMLwithoutBOM As System.Windows.Controls.CheckBox
    Friend WithEvents CheckEfattSDI_InserisciSempreCodFiscCedente As System.Windows.Controls.CheckBox

End Class
