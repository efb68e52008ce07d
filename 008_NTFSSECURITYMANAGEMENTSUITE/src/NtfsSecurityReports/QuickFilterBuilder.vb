Namespace NtfsSecurityReports
''' <summary>
''' Fills the field and operator combo boxes for a report's quick filter, and turns the chosen
''' field, operator and search text into a SQL-style filter expression; GetFilterCriteria gets the
''' column list from GetQuickFilterFields, calls BuildFilter for each term and joins the results.
''' </summary>
Friend Class QuickFilterBuilder
	''' <summary>
	''' Source name passed to WriteToLog by each of the three catch blocks in this class.
	''' </summary>
	Private Const QUICKFILTER_SOURCE As String = "Quick Filter"
	
	' Constant representing the Quick Filter ComboBox item for Any Field
	Private Const CBO_CONST_QF_ANY_FIELD As String = "Any Field"
	
	' Quick Filter Combo Box Controller: Op Value for finding all string fields.
	Const QF_STRING_OPERATOR As Short = 0
	
	' Quick Filter Combo Box Controller: Op Value for initialization.
	Const QF_CONSTANT_INIT_VALUE As Short = -1
	
  ' Method to load the Combobox with the field names of the grid headers available.
  Public Function LoadFieldsToCombo( _
  ByRef objCombo As ComboBox, _
    ByVal strReportID As ReportHelpers.AuditReportType,
    Optional ByRef strCommaSeparatedFieldsList As String = "") _
    As Boolean

    'Returns True if Successful or False if a problem generated.

    Dim strStringFieldsArray() As String
    Dim strCurrentField As String

    Try

      ' Stays False until the last step, so an exception leaves the result False after it is
      ' logged.
      LoadFieldsToCombo = False

      'Clear the current Combo Box list.
      objCombo.Items.Clear()
      'Add the String "Any Field" to the first entry.
      objCombo.Items.Add(CBO_CONST_QF_ANY_FIELD)  ' "Any Field"

      ' GetQuickFilterFields returns Nothing for a report type it has no case for; the For Each
      ' then throws, the catch logs it, and the result stays False with only Any Field in the
      ' list.
      strStringFieldsArray = GetQuickFilterFields( _
          strReportID)

      For Each strCurrentField In strStringFieldsArray
        'Add each field into the Combo Box.
        objCombo.Items.Add(strCurrentField)
      Next

      ' If the Combo Box has items, set the first as the current one.
      If objCombo.Items.Count > 0 Then

        ' The list holds at least Any Field at this point, so index 0 always selects Any Field.
        objCombo.SelectedIndex = 0

      End If

      LoadFieldsToCombo = True

    Catch ex As Exception
      Call NTFSSECURITYMANAGEMENTSUITECOMMON.mGlob. _
          WriteToLog( _
            Err.Number, ex.Message, _
            QUICKFILTER_SOURCE, "LoadFieldsToCombo")
    End Try


  End Function

  ''' <summary>
  ''' Fills objCombo with the operators for a field type: -1 clears the list and returns False, 0
  ''' gives only "=", and any other value gives "=" and "&lt;&gt;"; iFieldType is only read, never
  ''' changed.
  ''' </summary>
  Public Function LoadFilterOperatorsToCombo( _
      ByRef objCombo As ComboBox, _
      ByRef iFieldType As Short) _
      As Boolean

    Try
      LoadFilterOperatorsToCombo = False
      ' Cleared before the -1 check, so an initialization request still leaves an empty list.
      objCombo.Items.Clear()
      If iFieldType = QF_CONSTANT_INIT_VALUE Then
        Exit Function
        'Exit without processing since initialization was requested,
        'which presumably means that the user made a field selection
        'other than Any Field.
      End If

      Select Case iFieldType

        Case QF_STRING_OPERATOR
          objCombo.Items.Add("=")
        Case Else
          objCombo.Items.Add("=")
          objCombo.Items.Add("<>")

      End Select



      LoadFilterOperatorsToCombo = True

    Catch ex As Exception
      Call NTFSSECURITYMANAGEMENTSUITECOMMON.mGlob.WriteToLog _
           (Err.Number, ex.Message, _
             QUICKFILTER_SOURCE, "LoadFilterOperatorsToCombo")
    End Try

  End Function

  ''' <summary>
  ''' Returns one comparison for a field, or an empty string when the criteria is blank, the type is
  ''' -1 or unhandled, or a date or numeric criteria fails IsDate or IsNumeric; callers treat empty
  ''' as no filter. GetFilterCriteria always passes type 200, so only the text branch is reached
  ''' from there.
  ''' </summary>
  Private Function BuildFilter(ByVal strName As String, _
              ByVal iType As Short, ByVal sOp As String, _
              ByVal sCriteria As String) As String

    ' Builds the WHERE clause needed to filter response for this field.
    ' This function controls the type, ops and translation of the
    ' field values.

    ' Parameters:    strName = field name
    '                iType = field type
    '                sOp = operator selected to filter this field
    '                sCriteria = search criteria provided by the user


    Dim sWhcls As String = String.Empty
    Dim dDte As Date
    Dim sCriteriaReplaced As String

    BuildFilter = String.Empty

    ' Criteria made only of spaces counts as blank and yields no filter.
    If Len(Trim(sCriteria)) = 0 Then
      Exit Function
    End If

    If iType = QF_CONSTANT_INIT_VALUE Then Exit Function


    Select Case iType
      Case 130, 200, 201, 202, 203
        ' Text fields.
        Select Case sOp
          ' Maps the user's wildcards to the SQL LIKE ones, so "a*b?" becomes "a%b_".
          Case "like", "not like"
            sCriteriaReplaced = Replace(sCriteria, "*", "%")
            sCriteriaReplaced = Replace(sCriteriaReplaced, "?", "_")
            sWhcls = strName & Space(1) & sOp & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(sCriteriaReplaced)
          ' The starts-with and ends-with operators become LIKE patterns: criteria "abc" yields
          ' "abc%" here and "%abc" for the ends-with cases below.
          Case "starts with"
            sCriteriaReplaced = sCriteria & "%"
            sWhcls = strName & " like " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(sCriteriaReplaced)
          Case "does not start with"
            sCriteriaReplaced = sCriteria & "%"
            sWhcls = strName & " not like " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(sCriteriaReplaced)
          Case "ends with"
            sWhcls = strName & " like " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes("%" & sCriteria)
          Case "does not end with"
            sWhcls = strName & " not like " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes("%" & sCriteria)
          ' Any other operator, such as "=" or "<>", is placed between the field and the criteria
          ' with no wildcard mapping.
          Case Else
            sWhcls = strName & Space(1) & sOp & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(sCriteria)
        End Select
      ' Boolean criteria is appended without mGlob.Quotes, exactly as typed.
      Case 11
        ' Boolean fields.
        sWhcls = strName & Space(1) & sOp & Space(1) & sCriteria
      ' For like and not like only "*" is mapped to "%"; a "?" is left as it is.
      Case 7
        ' Date fields.
        If sOp = "like" OrElse sOp = "not like" Then
          sCriteriaReplaced = Replace(sCriteria, "*", "%")
          sWhcls = strName & Space(1) & sOp & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(sCriteriaReplaced)
        Else
          ' Criteria that IsDate rejects leaves sWhcls empty, so no date filter is produced.
          If IsDate(sCriteria) Then
            dDte = CDate(sCriteria)
            sCriteriaReplaced = BuildSQLiteDateString(strName, sOp, dDte)
            sWhcls = sCriteriaReplaced
          End If
        End If

      Case 3, 4, 5
        ' Numeric fields.

        If sOp = "like" OrElse sOp = "not like" Then
          sCriteriaReplaced = Replace(sCriteria, "*", "%")
          sWhcls = strName & Space(1) & sOp & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(sCriteriaReplaced)

        Else
          ' Non-numeric criteria gives no filter; numeric text is appended without quoting, so
          ' field [Count] with op "=" and criteria "42" gives "[Count] = 42".
          If IsNumeric(sCriteria) Then
            sWhcls = strName & Space(1) & sOp & Space(1) & sCriteria
          End If
        End If


    End Select

    BuildFilter = sWhcls

  End Function
  ' Returns a date comparison expression that tests the given field name
  ' with the specified op.
  '
  Private Function BuildSQLiteDateString _
  (ByVal fieldName As String, _
    ByVal op As String, _
    ByVal dateofbirth As DateTime) As String
    Dim funcbody As String = String.Empty
    Dim formattedresult As String
    formattedresult = String.Empty
    Dim dbformat As String
    dbformat = String.Empty


    dbformat = "format(" & fieldName & ", 'yyyymmddhhMM') " & op & Space(1)
    dbformat = dbformat & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(funcbody)
    formattedresult = dbformat

    BuildSQLiteDateString = formattedresult
  End Function


  '***********************************************************************
  'Purpose: Return the fields allowed for Quick Filter operations
  'Inputs : strReportID
  'Outputs : Returns Quick Filter fields as Array
  '************************************************************************
  Public Function GetQuickFilterFields(ByVal strReportID As ReportHelpers.AuditReportType) As String()


    ' Each report type maps to its own list of bracketed column names, which appear in this order
    ' in the combo after Any Field; a type with no case here leaves the result Nothing.
    Select Case strReportID
      Case ReportHelpers.AuditReportType.ShareAllChanges
        ' "[Change made on]" is the last entry of every list here, and GetFilterCriteria skips it
        ' when searching Any Field.
        GetQuickFilterFields = New String() {"[Host Name]",
          "[Domain Name]",
          "[Share Name]",
          "[Local Path]",
          "[Change Type]",
          "[Client Address]",
          "[Property Name]",
          "[Old Value]", "[New Value]",
          "[Event ID]", "[Change made by]",
          "[Change made on]"}
      Case ReportHelpers.AuditReportType.SharesAccess
        GetQuickFilterFields = New String() {"[Host Name]",
          "[Domain Name]",
          "[Share Name]",
          "[Local Path]", "[Change Type]",
          "[Client Address]", "[Event ID]",
          "[Change made by]", "[Change made on]"}

      ' Added and deleted shares use one list, as do permission and owner changes further down.
      Case ReportHelpers.AuditReportType.SharesAdded, ReportHelpers.AuditReportType.SharesDeleted
        GetQuickFilterFields = New String() {"[Host Name]",
          "[Domain Name]",
          "[Share Name]",
          "[Local Path]", "[Change Type]",
          "[Event ID]",
          "[Change made by]", "[Change made on]"}

      Case ReportHelpers.AuditReportType.SharesModified
        GetQuickFilterFields = New String() {"[Host Name]", "[Domain Name]",
          "[Share Name]",
          "[Local Path]", "[Change Type]",
          "[Property Name]", _
          "[Old Value]", "[New Value]",
          "[Event ID]", "[Change made by]",
          "[Change made on]"}

      Case ReportHelpers.AuditReportType.FileSystemActivity
        GetQuickFilterFields = New String() {"[Host Name]",
          "[Domain Name]", "[Object Name]",
          "[Local Path]", "[Process Name]",
          "[Accesses]", "[Accesses Description]",
          "[Event ID]", "[Change made by]",
          "[Change made on]"}
      Case ReportHelpers.AuditReportType.PermissionChange, ReportHelpers.AuditReportType.OwnerChange
        GetQuickFilterFields = New String() {"[Host Name]",
          "[Domain Name]", "[Object Name]",
          "[Local Path]", "[Change Type]",
          "[Property Name]", _
          "[Old Value]", "[New Value]",
          "[Event ID]", "[Change made by]",
          "[Change made on]"}

    End Select

  End Function

  'Return the quick filter criteria specified by the field names, operator and search conditions.
  Public Function GetFilterCriteria(ByVal strFieldName As String, _
                  ByVal strOperator As String, _
                  ByVal strSearchCondition As String, _
              ByVal strReportID As ReportHelpers.AuditReportType) _
              As String

    ' Builds the filter for one field, or for Any Field an OR of one term per listed column; blank
    ' search text gives an empty string, and a logged exception leaves the result Nothing.
    Dim strFilterCriteria As String
    Dim strCriteria As String
    Dim strQueryField As String
    Dim strQueryFieldsArray() As String


    Try

      strFilterCriteria = String.Empty

      If Len(Trim(strSearchCondition)) = 0 Then
        GetFilterCriteria = ""
        Exit Function
      End If

      ' Compared case-insensitively against the same text LoadFieldsToCombo adds first, so picking
      ' Any Field searches every listed column.
      If String.Compare(strFieldName, _
              "Any Field", True, _
              System.Globalization.CultureInfo.InvariantCulture) = 0 Then

        strQueryFieldsArray = GetQuickFilterFields( _
            strReportID)

        If Not strQueryFieldsArray Is Nothing Then
          ' Checked once before the loop, so every column gets the same operator; "=" with "ab*"
          ' becomes like, "<>" becomes not like, and other operators are left unchanged.
          If InStr(strSearchCondition, "*", CompareMethod.Binary) <> 0 Or
          InStr(strSearchCondition, "?", CompareMethod.Binary) <> 0 Then
            Select Case strOperator
              Case "="
                strOperator = "like"
              Case "<>"
                strOperator = "not like"
            End Select
          End If

          ' Traced for ShareAllChanges with "=" and "ab*": each of the 11 columns other than
          ' [Change made on] yields "[column] like" with "ab%", and the terms are joined as term
          ' OR term OR ...
          For Each strQueryField In strQueryFieldsArray

            'Excluding ChangeMadeOnDate Field.
            If String.Compare(strQueryField, "[Change made on]", True) <> 0 Then

              ' Every column is handled as text type 200, including [Event ID], so all of them go
              ' through the text branch.
              strCriteria = BuildFilter(strQueryField, _
                              200, _
                              strOperator, _
                              strSearchCondition)

              ' Empty terms are skipped, so the joined string never begins or ends with OR.
              If Len(Trim(strCriteria)) <> 0 Then
                strFilterCriteria = strFilterCriteria & _
                  IIf(String.IsNullOrEmpty(strFilterCriteria), _
                  strCriteria, _
                  " OR " & strCriteria)
              End If
            End If
          Next
        End If
      Else
          ' A single field gets the same wildcard switch, but only for "=" and "<>"; any other
          ' operator bypasses BuildFilter, so its criteria keeps "*" and "?" unmapped.
          Select Case strOperator

            Case "="
              If InStr(strSearchCondition, "*", CompareMethod.Binary) <> 0 Or _
              InStr(strSearchCondition, "?", CompareMethod.Binary) <> 0 Then
                strOperator = "like"
              End If
              ' For "[Share Name]", "=" and "a?c", the operator becomes like and BuildFilter maps
              ' the criteria to "a_c".
              strFilterCriteria = BuildFilter(strFieldName, _
                  200, strOperator, _
                  strSearchCondition)

            Case "<>"
              If InStr(strSearchCondition, "*", CompareMethod.Binary) <> 0 Or _
                InStr(strSearchCondition, "?", CompareMethod.Binary) <> 0 Then
                strOperator = "not like"
              End If
              strFilterCriteria = BuildFilter(strFieldName, _
                  200, strOperator, _
                  strSearchCondition)
            Case Else
              strFilterCriteria = strFieldName & Space(1) & strOperator & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strSearchCondition)
          End Select
      End If

      GetFilterCriteria = strFilterCriteria

    Catch ex As Exception
      ' The return value is not assigned on this path, so after logging the caller receives
      ' Nothing.
      Call NTFSSECURITYMANAGEMENTSUITECOMMON.mGlob.WriteToLog _
      (Err.Number, ex.Message, _
      QUICKFILTER_SOURCE, "GetFilterCriteria")

    End Try

  End Function

  ''' <summary>
  ''' No instance state is set up; every member works only from its arguments and the class
  ''' constants.
  ''' </summary>
  Public Sub New()
    MyBase.New()
  End Sub

End Class
End Namespace
