' Hides parts of a form during setup, based on the installation type and on feature bits of the
' current licence, so that one form layout can serve several installations. The single method
' reads the install type from oMenu. It then picks a branch by strNomeFile and, in the BN__ANAZ
' branch, also by strClasse, and looks up each control by name with NTSFindControlByName. Every
' control it hides gets Visible set to False and Tag set to "V", and toolbar items get the same
' pair through a cast to NTSBarMenuItem. The method never sets Visible to True, and it can only
' run once the named controls exist on the form.
Imports System.Convert
Imports System.Data.SqlClient
Imports SytaVan.CLA__MATR
Imports SytaVan.CLN__STD
Imports SytaVan.CLE__APP
Imports SytaVan.CLU__STR

Partial Public Class FRM__CHIL
    Inherits DevExpress.XtraEditors.XtraForm

	''' <summary>
	''' Every branch depends on the form fields strNomeFile and strClasse, so both must be set
	''' before the call. A strNomeFile with no matching Case changes nothing. For example,
	''' strNomeFile "BN__ANAZ" with strClasse "FRM__ESCI" and install type "A" hides the eighteen
	''' controls of the FRM__ESCI block and nothing else.
	''' </summary>
	Public Sub GctlInitFormDefault()

		' "T" is the default when there is no menu object. "T" is also the one value for which
		' every install-type test in this method is false, so with install type "T" only the
		' branches that test licence bits can hide anything.
		Dim cTipoInst As String = "T"
		' Holds the result of a single lookup as Object for the BN__CIVA and BNCGBILC branches,
		' which test it for Nothing before they use it.
		Dim ctrlActivate As Object = Nothing
		' Any exception raised in the branches is caught, passed to GestError together with this
		' form and oApp.InfoError, and rethrown wrapped in an NTSException, so callers only ever
		' receive that exception type from here.
		Try

			' The null test lets the method run without a menu object, in which case the install
			' type stays "T".
			If Not oMenu Is Nothing Then
				cTipoInst = oMenu.TipoInstall
			End If

			' strNomeFile selects a group of forms. Inside BN__ANAZ, strClasse then picks the
			' actual form, while every other Case acts on whatever form is opened under that file
			' name.
			Select Case strNomeFile

				' Four separate If blocks compare strClasse with different form names, so at most
				' one of them applies. Inside that block the install-type tests are not exclusive
				' of one another.
				Case "BN__ANAZ"

					' ctrl is reused for every lookup in this branch. Each Case declares its own
					' ctrl, which VB allows because each Case body is its own block scope.
					Dim ctrl As Control = Nothing

					If strClasse = "FRM__ANAZ" Then

						' Runs for every install type other than "T", so it adds to the "C" and
						' "A" blocks below rather than replacing them. With "C", this block hides
						' eight controls and the next one hides six, fourteen in all. With "A", it
						' hides eight and the "A" block hides twenty-one more plus two toolbar
						' items. With "T", nothing on this form changes.
						If cTipoInst <> "T" Then
							' Each statement looks up one control by name and hides it, using the
							' lookup result directly, so the form is expected to contain every
							' name listed in this block.
							ctrl = NTSFindControlByName(Me, "lbTb_mascli_1") : ctrl.Visible = False : ctrl.Tag = "V"
							ctrl = NTSFindControlByName(Me, "edTb_mascli_1") : ctrl.Visible = False : ctrl.Tag = "V"
							ctrl = NTSFindControlByName(Me, "lbXx_mascli_1") : ctrl.Visible = False : ctrl.Tag = "V"
							ctrl = NTSFindControlByName(Me, "lbTb_masfor_1") : ctrl.Visible = False : ctrl.Tag = "V"
							ctrl = NTSFindControlByName(Me, "edTb_masfor_1") : ctrl.Visible = False : ctrl.Tag = "V"
							ctrl = NTSFindControlByName(Me, "lbXx_masfor_1") : ctrl.Visible = False : ctrl.Tag = "V"
							ctrl = NTSFindControlByName(Me, "lbTb_mesech") : ctrl.Visible = False : ctrl.Tag = "V"
							ctrl = NTSFindControlByName(Me, "edTb_mesech") : ctrl.Visible = False : ctrl.Tag = "V"
						End If

						' Install type "C" also hides three date fields together with their
						' labels.
						If cTipoInst = "C" Then
							ctrl = NTSFindControlByName(Me, "lbTb_dtulap") : ctrl.Visible = False : ctrl.Tag = "V"
							ctrl = NTSFindControlByName(Me, "edTb_dtulap") : ctrl.Visible = False : ctrl.Tag = "V"
							ctrl = NTSFindControlByName(Me, "lbTb_dtulst") : ctrl.Visible = False : ctrl.Tag = "V"
							ctrl = NTSFindControlByName(Me, "edTb_dtulst") : ctrl.Visible = False : ctrl.Tag = "V"
							ctrl = NTSFindControlByName(Me, "lbTb_dtulaca") : ctrl.Visible = False : ctrl.Tag = "V"
							ctrl = NTSFindControlByName(Me, "edTb_dtulaca") : ctrl.Visible = False : ctrl.Tag = "V"
						End If

						' Install type "A" hides the largest set on this form. It includes whole
						' frames such as fmNonresidenti, and in WinForms a hidden container also
						' hides every control placed inside it.
						If cTipoInst = "A" Then
							ctrl = NTSFindControlByName(Me, "lbTb_aztitolo") : ctrl.Visible = False : ctrl.Tag = "V"
							ctrl = NTSFindControlByName(Me, "edTb_aztitolo") : ctrl.Visible = False : ctrl.Tag = "V"
							ctrl = NTSFindControlByName(Me, "fmNonresidenti") : ctrl.Visible = False : ctrl.Tag = "V"
							ctrl = NTSFindControlByName(Me, "ckTb_azsolo740") : ctrl.Visible = False : ctrl.Tag = "V"
							ctrl = NTSFindControlByName(Me, "ckTb_azsoggresi") : ctrl.Visible = False : ctrl.Tag = "V"
							ctrl = NTSFindControlByName(Me, "ckTb_azcondom") : ctrl.Visible = False : ctrl.Tag = "V"
							ctrl = NTSFindControlByName(Me, "lbTb_azcoddpr") : ctrl.Visible = False : ctrl.Tag = "V"
							ctrl = NTSFindControlByName(Me, "edTb_azcoddpr") : ctrl.Visible = False : ctrl.Tag = "V"
							ctrl = NTSFindControlByName(Me, "lbXx_azcoddpr") : ctrl.Visible = False : ctrl.Tag = "V"
							ctrl = NTSFindControlByName(Me, "lbTb_natura") : ctrl.Visible = False : ctrl.Tag = "V"
							ctrl = NTSFindControlByName(Me, "edTb_natura") : ctrl.Visible = False : ctrl.Tag = "V"
							ctrl = NTSFindControlByName(Me, "lbXx_natura") : ctrl.Visible = False : ctrl.Tag = "V"
							ctrl = NTSFindControlByName(Me, "lbTb_dtulvng") : ctrl.Visible = False : ctrl.Tag = "V"
							ctrl = NTSFindControlByName(Me, "edTb_dtulvng") : ctrl.Visible = False : ctrl.Tag = "V"
							ctrl = NTSFindControlByName(Me, "cmdVariaNatgiu") : ctrl.Visible = False : ctrl.Tag = "V"
							ctrl = NTSFindControlByName(Me, "lbTb_azcodstud") : ctrl.Visible = False : ctrl.Tag = "V"
							ctrl = NTSFindControlByName(Me, "edTb_azcodstud") : ctrl.Visible = False : ctrl.Tag = "V"
							ctrl = NTSFindControlByName(Me, "lbXx_azcodstud") : ctrl.Visible = False : ctrl.Tag = "V"
							ctrl = NTSFindControlByName(Me, "lbTb_azcodgrua") : ctrl.Visible = False : ctrl.Tag = "V"
							ctrl = NTSFindControlByName(Me, "edTb_azcodgrua") : ctrl.Visible = False : ctrl.Tag = "V"
							ctrl = NTSFindControlByName(Me, "lbXx_azcodgrua") : ctrl.Visible = False : ctrl.Tag = "V"
							' Variazione natura giuridica
							CType(NTSFindControlByName(Me, "tlbVisVarNatGiu"), NTSBarMenuItem).Visible = False
							' Toolbar items are found by the same name lookup but are
							' NTSBarMenuItem objects rather than Control, so each property is set
							' through its own cast instead of through ctrl.
							CType(NTSFindControlByName(Me, "tlbVisVarNatGiu"), NTSBarMenuItem).Tag = "V"
							' Variazione Attivita
							CType(NTSFindControlByName(Me, "tlbVisVarAttivit"), NTSBarMenuItem).Visible = False
							CType(NTSFindControlByName(Me, "tlbVisVarAttivit"), NTSBarMenuItem).Tag = "V"
						End If


					End If

					' FRM__ANIV has only an "A" block, so its ten listed controls stay visible
					' under "C" and "T".
					If strClasse = "FRM__ANIV" Then

						If cTipoInst = "A" Then
							ctrl = NTSFindControlByName(Me, "lbAi_codivapr") : ctrl.Visible = False : ctrl.Tag = "V"
							ctrl = NTSFindControlByName(Me, "edAi_codivapr") : ctrl.Visible = False : ctrl.Tag = "V"
							ctrl = NTSFindControlByName(Me, "lbXx_codivapr") : ctrl.Visible = False : ctrl.Tag = "V"
							ctrl = NTSFindControlByName(Me, "ckAi_ivagrup") : ctrl.Visible = False : ctrl.Tag = "V"
							ctrl = NTSFindControlByName(Me, "fmIvagruppo") : ctrl.Visible = False : ctrl.Tag = "V"
							ctrl = NTSFindControlByName(Me, "ckAi_dichanniva") : ctrl.Visible = False : ctrl.Tag = "V"
							ctrl = NTSFindControlByName(Me, "ckAi_comdatiiva") : ctrl.Visible = False : ctrl.Tag = "V"
							ctrl = NTSFindControlByName(Me, "lbAi_comelini") : ctrl.Visible = False : ctrl.Tag = "V"
							ctrl = NTSFindControlByName(Me, "edAi_comelini") : ctrl.Visible = False : ctrl.Tag = "V"
							ctrl = NTSFindControlByName(Me, "cbAi_comtipop") : ctrl.Visible = False : ctrl.Tag = "V"
						End If

					End If


					' FRM__DITA hides different controls for "A" and for "C". The two tests are
					' exclusive because cTipoInst holds one value: "A" hides the six controls of
					' the first block and "C" hides the four of the second.
					If strClasse = "FRM__DITA" Then

						If cTipoInst = "A" Then
							ctrl = NTSFindControlByName(Me, "lbAc_dtinipre") : ctrl.Visible = False : ctrl.Tag = "V"
							ctrl = NTSFindControlByName(Me, "edAc_dtinipre") : ctrl.Visible = False : ctrl.Tag = "V"
							ctrl = NTSFindControlByName(Me, "edAc_dtfinpre") : ctrl.Visible = False : ctrl.Tag = "V"
							ctrl = NTSFindControlByName(Me, "lbAc_cdtivapri") : ctrl.Visible = False : ctrl.Tag = "V"
							ctrl = NTSFindControlByName(Me, "edAc_cdtivapri") : ctrl.Visible = False : ctrl.Tag = "V"
							ctrl = NTSFindControlByName(Me, "lbXx_cdtivapri") : ctrl.Visible = False : ctrl.Tag = "V"
						End If

						If cTipoInst = "C" Then
							ctrl = NTSFindControlByName(Me, "lbAc_xlscee") : ctrl.Visible = False : ctrl.Tag = "V"
							ctrl = NTSFindControlByName(Me, "edAc_xlscee") : ctrl.Visible = False : ctrl.Tag = "V"
							ctrl = NTSFindControlByName(Me, "lbAc_xlsric") : ctrl.Visible = False : ctrl.Tag = "V"
							ctrl = NTSFindControlByName(Me, "edAc_xlsric") : ctrl.Visible = False : ctrl.Tag = "V"
						End If


					End If

					' Only install type "A" changes FRM__ESCI.
					If strClasse = "FRM__ESCI" Then

						If cTipoInst = "A" Then
							ctrl = NTSFindControlByName(Me, "lbTb_azcosoga") : ctrl.Visible = False : ctrl.Tag = "V"
							ctrl = NTSFindControlByName(Me, "cbTb_azcosoga") : ctrl.Visible = False : ctrl.Tag = "V"
							ctrl = NTSFindControlByName(Me, "ckTb_flopestr") : ctrl.Visible = False : ctrl.Tag = "V"
							ctrl = NTSFindControlByName(Me, "lbTb_numestr") : ctrl.Visible = False : ctrl.Tag = "V"
							ctrl = NTSFindControlByName(Me, "edTb_numestr") : ctrl.Visible = False : ctrl.Tag = "V"
							ctrl = NTSFindControlByName(Me, "lbXx_numestr") : ctrl.Visible = False : ctrl.Tag = "V"
							ctrl = NTSFindControlByName(Me, "ckTb_azconcfo") : ctrl.Visible = False : ctrl.Tag = "V"
							ctrl = NTSFindControlByName(Me, "lbTb_dtbilsta") : ctrl.Visible = False : ctrl.Tag = "V"
							ctrl = NTSFindControlByName(Me, "edTb_dtbilsta") : ctrl.Visible = False : ctrl.Tag = "V"
							ctrl = NTSFindControlByName(Me, "lbTb_dtbileff") : ctrl.Visible = False : ctrl.Tag = "V"
							ctrl = NTSFindControlByName(Me, "edTb_dtbileff") : ctrl.Visible = False : ctrl.Tag = "V"
							ctrl = NTSFindControlByName(Me, "lbTb_perricr1") : ctrl.Visible = False : ctrl.Tag = "V"
							ctrl = NTSFindControlByName(Me, "edTb_perricr1") : ctrl.Visible = False : ctrl.Tag = "V"
							ctrl = NTSFindControlByName(Me, "lbTb_perricr2") : ctrl.Visible = False : ctrl.Tag = "V"
							ctrl = NTSFindControlByName(Me, "edTb_perricr2") : ctrl.Visible = False : ctrl.Tag = "V"
							ctrl = NTSFindControlByName(Me, "lbTb_cdtsitso") : ctrl.Visible = False : ctrl.Tag = "V"
							ctrl = NTSFindControlByName(Me, "edTb_cdtsitso") : ctrl.Visible = False : ctrl.Tag = "V"
							ctrl = NTSFindControlByName(Me, "lbXx_cdtsitso") : ctrl.Visible = False : ctrl.Tag = "V"
						End If

					End If

				' Unlike BN__ANAZ, this branch does not check strClasse, so it applies to any form
				' opened under this file name that also passes the guard below.
				Case "BN__CLIE"
					Dim ctrl As Control = Nothing

					If cTipoInst = "C" Then
						' Only the first name is tested. When it is found, every other name in the
						' block is expected to exist on the same form as well. When it is missing,
						' the whole block is skipped, which lets forms without these controls
						' share the file name.
						If Not NTSFindControlByName(Me, "lbAn_codling") Is Nothing Then
							ctrl = NTSFindControlByName(Me, "lbAn_codling") : ctrl.Visible = False : ctrl.Tag = "V"
							ctrl = NTSFindControlByName(Me, "edAn_codling") : ctrl.Visible = False : ctrl.Tag = "V"
							ctrl = NTSFindControlByName(Me, "lbXx_codling") : ctrl.Visible = False : ctrl.Tag = "V"
							' tsClie is a tab control whose pages are hidden by page name through
							' the indexed property NTSVisible, not through a Visible property on
							' each page.
							ctrl = NTSFindControlByName(Me, "tsClie")
							CType(ctrl, NTSTabControl).NTSVisible("NtsTabPage3") = False
							CType(ctrl, NTSTabControl).NTSVisible("NtsTabPage6") = False
							CType(ctrl, NTSTabControl).NTSVisible("NtsTabPage7") = False
							CType(ctrl, NTSTabControl).NTSVisible("NtsTabPage8") = False
							CType(ctrl, NTSTabControl).NTSVisible("NtsTabPage9") = False

							CType(ctrl, NTSTabControl).NTSVisible("NtsTabPage10") = False

							' PAGAMENTI
							ctrl = NTSFindControlByName(Me, "lbAn_iban") : ctrl.Visible = False : ctrl.Tag = "V"
							' The remaining controls are hidden one by one, whichever tab page
							' they sit on.
							ctrl = NTSFindControlByName(Me, "edAn_iban") : ctrl.Visible = False : ctrl.Tag = "V"
							ctrl = NTSFindControlByName(Me, "lbAn_destin") : ctrl.Visible = False : ctrl.Tag = "V"
							ctrl = NTSFindControlByName(Me, "edAn_destin") : ctrl.Visible = False : ctrl.Tag = "V"
							ctrl = NTSFindControlByName(Me, "lbXx_destin") : ctrl.Visible = False : ctrl.Tag = "V"
							ctrl = NTSFindControlByName(Me, "lbAn_contfatt") : ctrl.Visible = False : ctrl.Tag = "V"
							ctrl = NTSFindControlByName(Me, "edAn_contfatt") : ctrl.Visible = False : ctrl.Tag = "V"
							ctrl = NTSFindControlByName(Me, "lbXx_contfatt") : ctrl.Visible = False : ctrl.Tag = "V"


							' Panels are hidden as units, so their child controls disappear with
							' them without being listed.
							ctrl = NTSFindControlByName(Me, "pnRiclassificazioni") : ctrl.Visible = False : ctrl.Tag = "V"
							ctrl = NTSFindControlByName(Me, "ckAn_spinc") : ctrl.Visible = False : ctrl.Tag = "V"
							ctrl = NTSFindControlByName(Me, "ckAn_bolli") : ctrl.Visible = False : ctrl.Tag = "V"

							ctrl = NTSFindControlByName(Me, "pnCondFornsx") : ctrl.Visible = False : ctrl.Tag = "V"
							ctrl = NTSFindControlByName(Me, "pnCondForndx") : ctrl.Visible = False : ctrl.Tag = "V"

						End If


					End If

				Case "BN__GROL"

				' Here the condition is a licence bit, not the install type.
				' ModuliExtDittaDitt(DittaCorrente) returns a value for the current company, and
				' And 4096 keeps only that one bit. A value of 4097 gives 4096, which VB treats as
				' True, while a value of 2048 gives 0 and leaves the form unchanged.
				Case "BNMGARTI"
					Dim ctrl As Control = Nothing
					' This reads oMenu without the null test used at the top, so this branch and
					' the next two expect a menu object to be present.
					If oMenu.ModuliExtDittaDitt(DittaCorrente) And 4096 Then
						' Both article forms hide the same four check boxes. FRMMGARTI also hides
						' the last-phase field with its label and the fmUbiFasi frame.
						If strClasse = "FRMMGARTI" Then
							If Not NTSFindControlByName(Me, "ckAr_gesfasi") Is Nothing Then
								ctrl = NTSFindControlByName(Me, "ckAr_gesfasi") : ctrl.Visible = False : ctrl.Tag = "V"
								ctrl = NTSFindControlByName(Me, "ckAr_geslotti") : ctrl.Visible = False : ctrl.Tag = "V"
								ctrl = NTSFindControlByName(Me, "ckAr_gestmatr") : ctrl.Visible = False : ctrl.Tag = "V"
								ctrl = NTSFindControlByName(Me, "ckAr_gesubic") : ctrl.Visible = False : ctrl.Tag = "V"
								ctrl = NTSFindControlByName(Me, "lbAr_ultfase") : ctrl.Visible = False : ctrl.Tag = "V"
								ctrl = NTSFindControlByName(Me, "edAr_ultfase") : ctrl.Visible = False : ctrl.Tag = "V"
								ctrl = NTSFindControlByName(Me, "fmUbiFasi") : ctrl.Visible = False : ctrl.Tag = "V"
							End If
						ElseIf strClasse = "FRMMGDUAR" Then
							If Not NTSFindControlByName(Me, "ckAr_gesfasi") Is Nothing Then
								ctrl = NTSFindControlByName(Me, "ckAr_gesfasi") : ctrl.Visible = False : ctrl.Tag = "V"
								ctrl = NTSFindControlByName(Me, "ckAr_geslotti") : ctrl.Visible = False : ctrl.Tag = "V"
								ctrl = NTSFindControlByName(Me, "ckAr_gestmatr") : ctrl.Visible = False : ctrl.Tag = "V"
								ctrl = NTSFindControlByName(Me, "ckAr_gesubic") : ctrl.Visible = False : ctrl.Tag = "V"
							End If
						End If
					End If

				' Uses the same licence bit as BNMGARTI but has no strClasse test, so it acts on
				' any form under this file name that has the guard control.
				Case "BNMGARTV"
					Dim ctrl As Control = Nothing
					If oMenu.ModuliExtDittaDitt(DittaCorrente) And 4096 Then

						If Not NTSFindControlByName(Me, "ckAr_geslotti") Is Nothing Then
							ctrl = NTSFindControlByName(Me, "ckAr_geslotti") : ctrl.Visible = False : ctrl.Tag = "V"
							ctrl = NTSFindControlByName(Me, "ckAr_gestmatr") : ctrl.Visible = False : ctrl.Tag = "V"
							ctrl = NTSFindControlByName(Me, "ckAr_gesubic") : ctrl.Visible = False : ctrl.Tag = "V"
							ctrl = NTSFindControlByName(Me, "fmUbiFasi") : ctrl.Visible = False : ctrl.Tag = "V"
						End If

					End If
				' Under the same bit test, hides nine option controls, with the first one acting
				' as the guard for the whole group.
				Case "BNMGSCHE"
					Dim ctrl As Control = Nothing
					If oMenu.ModuliExtDittaDitt(DittaCorrente) And 4096 Then

						If Not NTSFindControlByName(Me, "opLapchiu") Is Nothing Then
							ctrl = NTSFindControlByName(Me, "opLapchiu") : ctrl.Visible = False : ctrl.Tag = "V"
							ctrl = NTSFindControlByName(Me, "opLaperti") : ctrl.Visible = False : ctrl.Tag = "V"
							ctrl = NTSFindControlByName(Me, "opLsaldo") : ctrl.Visible = False : ctrl.Tag = "V"
							ctrl = NTSFindControlByName(Me, "opMapchiu") : ctrl.Visible = False : ctrl.Tag = "V"
							ctrl = NTSFindControlByName(Me, "opMaperte") : ctrl.Visible = False : ctrl.Tag = "V"
							ctrl = NTSFindControlByName(Me, "opMsaldo") : ctrl.Visible = False : ctrl.Tag = "V"
							ctrl = NTSFindControlByName(Me, "opUapchiu") : ctrl.Visible = False : ctrl.Tag = "V"
							ctrl = NTSFindControlByName(Me, "opUaperte") : ctrl.Visible = False : ctrl.Tag = "V"
							ctrl = NTSFindControlByName(Me, "opUsaldo") : ctrl.Visible = False : ctrl.Tag = "V"
						End If

					End If
				' BNCEPECE, BNPEANPE and BNCEANCE follow one pattern: install type "A", a single
				' guard name, then a fixed list of controls hidden.
				Case "BNCEPECE"
					Dim ctrl As Control = Nothing
					If cTipoInst = "A" Then

						If Not NTSFindControlByName(Me, "lbTb_valmaxincuq") Is Nothing Then
							ctrl = NTSFindControlByName(Me, "lbTb_valmaxincuq") : ctrl.Visible = False : ctrl.Tag = "V"
							ctrl = NTSFindControlByName(Me, "edtb_valmaxincuq") : ctrl.Visible = False : ctrl.Tag = "V"
							ctrl = NTSFindControlByName(Me, "ckTb_calcggimm") : ctrl.Visible = False : ctrl.Tag = "V"
							ctrl = NTSFindControlByName(Me, "ckTb_contrqsuven") : ctrl.Visible = False : ctrl.Tag = "V"
							ctrl = NTSFindControlByName(Me, "ckTb_calcggimmciv") : ctrl.Visible = False : ctrl.Tag = "V"
						End If

					End If

				Case "BNPEANPE"
					Dim ctrl As Control = Nothing
					If cTipoInst = "A" Then

						' If the guard combo is absent from the form, all nine controls in this
						' block are left visible.
						If Not NTSFindControlByName(Me, "cbPe_7claatt") Is Nothing Then
							ctrl = NTSFindControlByName(Me, "cbPe_7claatt") : ctrl.Visible = False : ctrl.Tag = "V"
							ctrl = NTSFindControlByName(Me, "cbPe_7codass") : ctrl.Visible = False : ctrl.Tag = "V"
							ctrl = NTSFindControlByName(Me, "edPe_7ecced") : ctrl.Visible = False : ctrl.Tag = "V"
							ctrl = NTSFindControlByName(Me, "edPe_7tabpre") : ctrl.Visible = False : ctrl.Tag = "V"

							ctrl = NTSFindControlByName(Me, "lbPe_7claatt") : ctrl.Visible = False : ctrl.Tag = "V"
							ctrl = NTSFindControlByName(Me, "lbPe_7codass") : ctrl.Visible = False : ctrl.Tag = "V"
							ctrl = NTSFindControlByName(Me, "lbPe_7ecced") : ctrl.Visible = False : ctrl.Tag = "V"
							ctrl = NTSFindControlByName(Me, "lbPe_7tabpre") : ctrl.Visible = False : ctrl.Tag = "V"
							ctrl = NTSFindControlByName(Me, "lbXx_7tabpre") : ctrl.Visible = False : ctrl.Tag = "V"
						End If

					End If

				Case "BNCEANCE"
					Dim ctrl As Control = Nothing
					If cTipoInst = "A" Then

						If Not NTSFindControlByName(Me, "cbAe_mincalcut") Is Nothing Then
							ctrl = NTSFindControlByName(Me, "cbAe_mincalcut") : ctrl.Visible = False : ctrl.Tag = "V"
							ctrl = NTSFindControlByName(Me, "ckAe_agev388") : ctrl.Visible = False : ctrl.Tag = "V"
							ctrl = NTSFindControlByName(Me, "ckAe_ricavstu") : ctrl.Visible = False : ctrl.Tag = "V"
							ctrl = NTSFindControlByName(Me, "lbAe_mincalcut") : ctrl.Visible = False : ctrl.Tag = "V"
						End If

					End If
				' BN__ANPC and BN__SOTC hide matching sets that differ only in field prefix, Pc_
				' here and An_ there. Their "A" and "C" blocks are separate If statements, and
				' because cTipoInst holds one value, at most one of them runs.
				Case "BN__ANPC"
					Dim ctrl As Control = Nothing
					If cTipoInst = "A" Then

						' The "A" block hides twenty-two controls, including four whole frames,
						' behind the lbPc_cksegno guard.
						If Not NTSFindControlByName(Me, "lbPc_cksegno") Is Nothing Then
							ctrl = NTSFindControlByName(Me, "lbPc_cksegno") : ctrl.Visible = False : ctrl.Tag = "V"
							ctrl = NTSFindControlByName(Me, "cbPc_cksegno") : ctrl.Visible = False : ctrl.Tag = "V"
							ctrl = NTSFindControlByName(Me, "cbPc_cosvend") : ctrl.Visible = False : ctrl.Tag = "V"
							ctrl = NTSFindControlByName(Me, "lbPc_cosvend") : ctrl.Visible = False : ctrl.Tag = "V"

							ctrl = NTSFindControlByName(Me, "fmRicavometro") : ctrl.Visible = False : ctrl.Tag = "V"
							ctrl = NTSFindControlByName(Me, "fmStudi") : ctrl.Visible = False : ctrl.Tag = "V"

							ctrl = NTSFindControlByName(Me, "cbPc_azcom") : ctrl.Visible = False : ctrl.Tag = "V"
							ctrl = NTSFindControlByName(Me, "lbPc_azcom") : ctrl.Visible = False : ctrl.Tag = "V"

							ctrl = NTSFindControlByName(Me, "lbPc_funzionLabel") : ctrl.Visible = False : ctrl.Tag = "V"
							ctrl = NTSFindControlByName(Me, "edPc_funzion") : ctrl.Visible = False : ctrl.Tag = "V"
							ctrl = NTSFindControlByName(Me, "lbXx_funzion") : ctrl.Visible = False : ctrl.Tag = "V"
							ctrl = NTSFindControlByName(Me, "edPc_indiidd") : ctrl.Visible = False : ctrl.Tag = "V"
							ctrl = NTSFindControlByName(Me, "lbPc_indiidd") : ctrl.Visible = False : ctrl.Tag = "V"
							ctrl = NTSFindControlByName(Me, "edPc_voceirap") : ctrl.Visible = False : ctrl.Tag = "V"
							ctrl = NTSFindControlByName(Me, "lbPc_voceirapLabel") : ctrl.Visible = False : ctrl.Tag = "V"
							ctrl = NTSFindControlByName(Me, "lbXx_voceirap") : ctrl.Visible = False : ctrl.Tag = "V"

							ctrl = NTSFindControlByName(Me, "lbPc_varirap") : ctrl.Visible = False : ctrl.Tag = "V"
							ctrl = NTSFindControlByName(Me, "cbPc_varirap") : ctrl.Visible = False : ctrl.Tag = "V"
							ctrl = NTSFindControlByName(Me, "edPc_pervari") : ctrl.Visible = False : ctrl.Tag = "V"
							ctrl = NTSFindControlByName(Me, "lbPc_pervari") : ctrl.Visible = False : ctrl.Tag = "V"

							ctrl = NTSFindControlByName(Me, "ckOpzgest1") : ctrl.Visible = False : ctrl.Tag = "V"
							ctrl = NTSFindControlByName(Me, "fmUsaContoFunz") : ctrl.Visible = False : ctrl.Tag = "V"

						End If
					End If
					' The "C" block uses its own guard, lbRiclassif, so each block checks for the
					' controls it is about to hide. It hides ten controls.
					If cTipoInst = "C" Then

						If Not NTSFindControlByName(Me, "lbRiclassif") Is Nothing Then
							ctrl = NTSFindControlByName(Me, "lbRiclassif") : ctrl.Visible = False : ctrl.Tag = "V"
							ctrl = NTSFindControlByName(Me, "lbCee") : ctrl.Visible = False : ctrl.Tag = "V"
							ctrl = NTSFindControlByName(Me, "lbPc_kpccee") : ctrl.Visible = False : ctrl.Tag = "V"
							ctrl = NTSFindControlByName(Me, "lbPc_kpccee2") : ctrl.Visible = False : ctrl.Tag = "V"

							ctrl = NTSFindControlByName(Me, "edPc_kpccee") : ctrl.Visible = False : ctrl.Tag = "V"
							ctrl = NTSFindControlByName(Me, "edPc_kpccee2") : ctrl.Visible = False : ctrl.Tag = "V"

							ctrl = NTSFindControlByName(Me, "lbPc_rifricd") : ctrl.Visible = False : ctrl.Tag = "V"
							ctrl = NTSFindControlByName(Me, "lbPc_rifrica") : ctrl.Visible = False : ctrl.Tag = "V"

							ctrl = NTSFindControlByName(Me, "edPc_rifricd") : ctrl.Visible = False : ctrl.Tag = "V"
							ctrl = NTSFindControlByName(Me, "edPc_rifrica") : ctrl.Visible = False : ctrl.Tag = "V"
						End If
					End If


				' Same structure as BN__ANPC with An_ field names. The frames, ckOpzgest1 and
				' lbXx_ labels carry the same names in both branches.
				Case "BN__SOTC"
					Dim ctrl As Control = Nothing
					If cTipoInst = "A" Then

						If Not NTSFindControlByName(Me, "lbAn_cksegno") Is Nothing Then
							ctrl = NTSFindControlByName(Me, "lbAn_cksegno") : ctrl.Visible = False : ctrl.Tag = "V"
							ctrl = NTSFindControlByName(Me, "cbAn_cksegno") : ctrl.Visible = False : ctrl.Tag = "V"
							ctrl = NTSFindControlByName(Me, "cbAn_cosvend") : ctrl.Visible = False : ctrl.Tag = "V"
							ctrl = NTSFindControlByName(Me, "lbAn_cosvend") : ctrl.Visible = False : ctrl.Tag = "V"

							ctrl = NTSFindControlByName(Me, "fmRicavometro") : ctrl.Visible = False : ctrl.Tag = "V"
							ctrl = NTSFindControlByName(Me, "fmStudi") : ctrl.Visible = False : ctrl.Tag = "V"

							ctrl = NTSFindControlByName(Me, "cbAn_azcom") : ctrl.Visible = False : ctrl.Tag = "V"
							ctrl = NTSFindControlByName(Me, "lbAn_azcom") : ctrl.Visible = False : ctrl.Tag = "V"

							ctrl = NTSFindControlByName(Me, "lbAn_funzionLabel") : ctrl.Visible = False : ctrl.Tag = "V"
							ctrl = NTSFindControlByName(Me, "edAn_funzion") : ctrl.Visible = False : ctrl.Tag = "V"
							ctrl = NTSFindControlByName(Me, "lbXx_funzion") : ctrl.Visible = False : ctrl.Tag = "V"
							ctrl = NTSFindControlByName(Me, "edAn_indiidd") : ctrl.Visible = False : ctrl.Tag = "V"
							ctrl = NTSFindControlByName(Me, "lbAn_indiidd") : ctrl.Visible = False : ctrl.Tag = "V"
							ctrl = NTSFindControlByName(Me, "edAn_voceirap") : ctrl.Visible = False : ctrl.Tag = "V"
							ctrl = NTSFindControlByName(Me, "lbAn_voceirapLabel") : ctrl.Visible = False : ctrl.Tag = "V"
							ctrl = NTSFindControlByName(Me, "lbXx_voceirap") : ctrl.Visible = False : ctrl.Tag = "V"

							ctrl = NTSFindControlByName(Me, "lbAn_varirap") : ctrl.Visible = False : ctrl.Tag = "V"
							ctrl = NTSFindControlByName(Me, "cbAn_varirap") : ctrl.Visible = False : ctrl.Tag = "V"
							ctrl = NTSFindControlByName(Me, "edAn_pervari") : ctrl.Visible = False : ctrl.Tag = "V"
							ctrl = NTSFindControlByName(Me, "lbAn_pervari") : ctrl.Visible = False : ctrl.Tag = "V"

							ctrl = NTSFindControlByName(Me, "ckOpzgest1") : ctrl.Visible = False : ctrl.Tag = "V"
							ctrl = NTSFindControlByName(Me, "fmUsaContoFunz") : ctrl.Visible = False : ctrl.Tag = "V"

						End If
					End If
					' As in BN__ANPC, install type "C" hides ten reclassification controls guarded
					' by lbRiclassif.
					If cTipoInst = "C" Then

						If Not NTSFindControlByName(Me, "lbRiclassif") Is Nothing Then
							ctrl = NTSFindControlByName(Me, "lbRiclassif") : ctrl.Visible = False : ctrl.Tag = "V"
							ctrl = NTSFindControlByName(Me, "lbCee") : ctrl.Visible = False : ctrl.Tag = "V"
							ctrl = NTSFindControlByName(Me, "lbAn_kpccee") : ctrl.Visible = False : ctrl.Tag = "V"
							ctrl = NTSFindControlByName(Me, "lbAn_kpccee2") : ctrl.Visible = False : ctrl.Tag = "V"

							ctrl = NTSFindControlByName(Me, "edAn_kpccee") : ctrl.Visible = False : ctrl.Tag = "V"
							ctrl = NTSFindControlByName(Me, "edAn_kpccee2") : ctrl.Visible = False : ctrl.Tag = "V"

							ctrl = NTSFindControlByName(Me, "lbAn_rifricd") : ctrl.Visible = False : ctrl.Tag = "V"
							ctrl = NTSFindControlByName(Me, "lbAn_rifrica") : ctrl.Visible = False : ctrl.Tag = "V"

							ctrl = NTSFindControlByName(Me, "edAn_rifricd") : ctrl.Visible = False : ctrl.Tag = "V"
							ctrl = NTSFindControlByName(Me, "edAn_rifrica") : ctrl.Visible = False : ctrl.Tag = "V"
						End If
					End If


				Case "BN__CIVA"
					If cTipoInst = "A" Then
						ctrlActivate = NTSFindControlByName(Me, "grvCiva")
						If Not ctrlActivate Is Nothing Then
						End If
					End If

				' Only one control is involved, so the lookup result serves as its own guard. It
				' is kept in ctrlActivate and cast to Control only after the Nothing test.
				Case "BNCGBILC"
					If cTipoInst = "A" Then
						ctrlActivate = NTSFindControlByName(Me, "ckStIrap1")
						If Not ctrlActivate Is Nothing Then
							CType(ctrlActivate, Control).Visible = False : CType(ctrlActivate, Control).Tag = "V"
						End If
					End If

				' BNORGSOR and BNVEBOLL read the licence from oApp.ActKey.ModuliExtAzienda instead
				' of oMenu, and they test different bits: 2048 here and 4096 in BNVEBOLL. A value
				' of 6144 sets both bits and hides the items on both forms, while 2048 alone hides
				' them only here.
				Case "BNORGSOR"
					' Inibizione tools lotti e ubicazioni
					If oApp.ActKey.ModuliExtAzienda And 2048 Then
						' Only tlbRecordLotto is tested; tlbRecordUbicazione is expected to be
						' present whenever it is.
						If Not NTSFindControlByName(Me, "tlbRecordLotto") Is Nothing Then
							CType(NTSFindControlByName(Me, "tlbRecordLotto"), NTSBarMenuItem).Visible = False
							CType(NTSFindControlByName(Me, "tlbRecordLotto"), NTSBarMenuItem).Tag = "V"
							CType(NTSFindControlByName(Me, "tlbRecordUbicazione"), NTSBarMenuItem).Visible = False
							CType(NTSFindControlByName(Me, "tlbRecordUbicazione"), NTSBarMenuItem).Tag = "V"
						End If
					End If

				' Same two toolbar items as BNORGSOR, hidden when bit 4096 of the company licence
				' value is set.
				Case "BNVEBOLL"
					If oApp.ActKey.ModuliExtAzienda And 4096 Then
						If Not NTSFindControlByName(Me, "tlbRecordLotto") Is Nothing Then
							CType(NTSFindControlByName(Me, "tlbRecordLotto"), NTSBarMenuItem).Visible = False
							CType(NTSFindControlByName(Me, "tlbRecordLotto"), NTSBarMenuItem).Tag = "V"
							CType(NTSFindControlByName(Me, "tlbRecordUbicazione"), NTSBarMenuItem).Visible = False
							CType(NTSFindControlByName(Me, "tlbRecordUbicazione"), NTSBarMenuItem).Tag = "V"
						End If
					End If

			End Select

		Catch ex As Exception
			' Riprendo l'errore ...
			Throw (New NTSException(GestError(ex, Me, "", oApp.InfoError, "", False)))
		End Try

	End Sub

End Class
