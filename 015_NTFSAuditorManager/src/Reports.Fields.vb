' Builds the column part of a report's SELECT statement, chosen by the open report tab. The
' read-only Fields property strips the "Reports-" prefix from objDataHandler.GStr_Tab and matches
' the rest against fixed report labels. For most labels it returns a fixed string of bracketed
' column names. Some results also depend on the back-end database type, on the IncludeMembership,
' IncludeSID and IncludeMember flags, on IsSQLExport, or on the search and audit settings. Because
' the result is read fresh on every call, those flags must be set before Fields is read.
#Region "Imports"

Imports Microsoft.VisualBasic.Compatibility
Imports System.IO
Imports System.Data.OleDb
Imports Pelvera.NTFSAuditor.Collector
Imports NTFSSecurityManagementSuiteCommon
Imports System.Runtime.InteropServices
Imports System.Text.RegularExpressions

#End Region
#Region "Public class"
Partial Public Class Reports

#Region "Private variable"
#End Region

#Region "Dynamic query"
	''' <summary>
	''' Returns a comma-separated column list, with aliases where needed, ready to follow SELECT.
	''' Reports outside the listed labels get String.Empty unless IsSearchReport is set. In one
	''' search and audit path the Get ends without any Return, so the property yields Nothing.
	''' </summary>
	Public ReadOnly Property Fields() As String
		Get

			' Replace removes every "Reports-" from the tab name, so "Reports-Report16" is matched
			' here as "Report16".
			Select Case Replace(objDataHandler.GStr_Tab, "Reports-", "")

				' The share report joins domain and server into one "Domain/Server" column,
				' written in the dialect of the active back end.
				Case "Report16"
					' Every back end other than MSAccess gets the T-SQL form in the Else branch.
					If ADConnectionManager.BackEndDatabase = backendDatabase.MSAccess Then
						' Access form: iif picks ServerName alone when DomainName equals a single
						' space, and otherwise joins the two with & around a backslash. For
						' example, DomainName "D" and ServerName "S" give "D\S".
						Return "iif([DomainName] =' ', [ServerName] , [DomainName] & '\' & [ServerName]) As [Domain/Server], [ShareName],[Path], [MaximumUses], [Comment]"
					Else
						' T-SQL form: a scalar subquery without FROM, whose CASE reads the outer
						' row. It tests DomainName against an empty string and joins with +
						' instead of &.
						Return "(Select Case when ([DomainName]='') THEN [ServerName] else [DomainName] + '\'+ [ServerName] END )as [Domain/Server], [ShareName],[Path], [MaximumUses], [Comment]"
					End If

				' Like Report16, but it adds user, access and security columns, and it qualifies
				' the domain and server columns by table.
				Case "Report17"
					If ADConnectionManager.BackEndDatabase = backendDatabase.MSAccess Then
						' Only DomainName and ServerName are prefixed with tblShare; the remaining
						' columns are left unqualified.
						Return "iif(tblShare.[DomainName] =' ', tblShare.[ServerName] , tblShare.[DomainName] & '\' & tblShare.[ServerName])as [Domain/Server], [ShareName],[Path], [UserName], [Access Type], [Security], [MaximumUses], [Comment]"
					Else
						' Each DomainName and ServerName reference gets a three-part name built
						' from GetSQLDBName, then dbo, then GetSQLTablesName followed by
						' Gstr_TableTimeStamp and "tblShare". With the parts written as db, pre
						' and ts, this gives [db].dbo.[pretstblShare].[DomainName], so the
						' timestamp picks which snapshot table is read.
						Return " (Select Case when ([" & ADConnectionManager.GetSQLDBName() & "].dbo.[" & ADConnectionManager.GetSQLTablesName() & objDataHandler.Gstr_TableTimeStamp & "tblShare].[DomainName]='') THEN [" & ADConnectionManager.GetSQLDBName() & "].dbo.[" & ADConnectionManager.GetSQLTablesName() & objDataHandler.Gstr_TableTimeStamp & "tblShare].[ServerName] else [" & ADConnectionManager.GetSQLDBName() & "].dbo.[" & ADConnectionManager.GetSQLTablesName() & objDataHandler.Gstr_TableTimeStamp & "tblShare].[DomainName] + '\'+ [" & ADConnectionManager.GetSQLDBName() & "].dbo.[" & ADConnectionManager.GetSQLTablesName() & objDataHandler.Gstr_TableTimeStamp & "tblShare].[ServerName] END )as [Domain/Server], [ShareName],[Path], [UserName], [Access Type],[Security], [MaximumUses], [Comment]"

					End If
				' The domain and server reports read the columns GetSQL's tables hold, in the order of
				' GetGridHeader's columns.
				Case "Report3"
					Return "[DomainName], [ServerName], [OSType]"
				Case "Report4"
					Return "[DomainName], [ServerName], [ServerType], [OSType]"
				Case "Report7"
					' DomainName and ServerName are qualified with tblAudit; OSType and
					' AuditStatus are left bare.
					Return "tblAudit.[DomainName], tblAudit.[ServerName], [OSType], [AuditStatus]"
				' Both labels share one Domain/Server expression, and IIf adds the trailing
				' columns: Report114 gets GroupName, UserName and Type, and Report15 gets
				' UserName, Type and Privilege.
				Case "Report114", "Report15"
					' A server's rows carry a blank domain, as the shares' do (Report16).
					If ADConnectionManager.BackEndDatabase = backendDatabase.MSAccess Then
						' IIf repeats the tab test from the Select Case. Both branch strings are
						' constants, so evaluating both costs nothing.
						Return "iif([DomainName] =' ', [ServerName] , [DomainName] & '\' & [ServerName]) As [Domain/Server], " & IIf(Replace(objDataHandler.GStr_Tab, "Reports-", "") = "Report114", "[GroupName], [UserName], [Type]", "[UserName], [Type], [Privilege]")
					Else
						Return "(Select Case when ([DomainName]='') THEN [ServerName] else [DomainName] + '\'+ [ServerName] END )as [Domain/Server], " & IIf(Replace(objDataHandler.GStr_Tab, "Reports-", "") = "Report114", "[GroupName], [UserName], [Type]", "[UserName], [Type], [Privilege]")
					End If
				' Folder permission report led by user name. The three Include flags decide which
				' optional column groups appear.
				Case "Report222"
					' An SQL export ignores the flags and always takes the full 15-column list
					' given in the Else branch.
					If IsSQLExport = False Then
						' The If chain tests all three flags first, then the pairs, then the
						' single flags. That order matters: testing a single flag first would
						' capture a combination and drop its other columns. The base list has 10
						' columns; SID adds 1 and Member of adds 1. IncludeMember adds Members,
						' Member Type and Sub-Group Members. For example, Membership and Member
						' without SID give 10+1+3 = 14 columns.
						If IncludeMembership = True And IncludeSID = True And IncludeMember = True Then
							Return "[User Name],[Full Path], [Folder Path], [Sub-Folders], [Owner],[SID],[Account Type],[Member of],[Members],[Member Type],[Sub-Group Members],[Access Type], [Inherited], [Security], [Apply To]"

						ElseIf IncludeMembership = True And IncludeSID = True Then
							Return "[User Name],[Full Path], [Folder Path], [Sub-Folders], [Owner],[SID],[Account Type],[Member of],[Access Type], [Inherited], [Security], [Apply To]"
						ElseIf IncludeMembership = True And IncludeMember = True Then
							Return "[User Name],[Full Path], [Folder Path], [Sub-Folders], [Owner],[Account Type],[Member of],[Members],[Member Type],[Sub-Group Members],[Access Type], [Inherited], [Security], [Apply To]"
						ElseIf IncludeMember = True And IncludeSID = True Then
							Return "[User Name],[Full Path], [Folder Path], [Sub-Folders], [Owner],[SID],[Account Type],[Members],[Member Type],[Sub-Group Members],[Access Type], [Inherited], [Security], [Apply To]"
						ElseIf IncludeMembership = True Then
							Return "[User Name],[Full Path], [Folder Path], [Sub-Folders], [Owner],[Account Type],[Member of],[Access Type], [Inherited], [Security], [Apply To]"
						ElseIf IncludeMember = True Then
							Return "[User Name],[Full Path], [Folder Path], [Sub-Folders], [Owner],[Account Type],[Members],[Member Type],[Sub-Group Members],[Access Type], [Inherited], [Security], [Apply To]"
						ElseIf IncludeSID = True Then
							Return "[User Name],[Full Path], [Folder Path], [Sub-Folders], [Owner],[SID],[Account Type],[Access Type], [Inherited], [Security], [Apply To]"

						Else
							' With no flags set, only the 10 base columns remain.
							Return "[User Name],[Full Path],[Folder Path], [Sub-Folders], [Owner],[Account Type],[Access Type], [Inherited], [Security], [Apply To]"
						End If
					Else
						' The full list matches the all-flags case above.
						Return "[User Name],[Full Path], [Folder Path], [Sub-Folders], [Owner],[SID],[Account Type],[Member of],[Members],[Member Type],[Sub-Group Members],[Access Type], [Inherited], [Security], [Apply To]"
					End If
				' Owner-only listing for folders and files, with no user or permission columns.
				Case "Report210"
					Return "[Full Path],[Folder/File Path], [Folder/File Name], [Folder/File Type], [Owner]"
				' Same flag logic and column groups as Report222, but Full Path leads and User
				' Name moves to just after Owner.
				Case "Report211"
					If IsSQLExport = False Then
						If IncludeMembership = True And IncludeSID = True And IncludeMember = True Then
							Return "[Full Path],[Folder Path], [Sub-Folders], [Owner], [User Name],[SID],[Account Type],[Member of],[Members],[Member Type],[Sub-Group Members],[Access Type],[Inherited], [Security], [Apply To]"

						ElseIf IncludeMembership = True And IncludeSID = True Then
							Return "[Full Path],[Folder Path], [Sub-Folders], [Owner], [User Name],[SID],[Account Type],[Member of],[Access Type],[Inherited], [Security], [Apply To]"
						ElseIf IncludeMembership = True And IncludeMember = True Then
							Return "[Full Path],[Folder Path], [Sub-Folders], [Owner], [User Name],[Account Type],[Member of],[Members],[Member Type],[Sub-Group Members],[Access Type],[Inherited], [Security], [Apply To]"
						ElseIf IncludeMember = True And IncludeSID = True Then
							Return "[Full Path],[Folder Path], [Sub-Folders], [Owner], [User Name],[SID],[Account Type],[Members],[Member Type],[Sub-Group Members],[Access Type],[Inherited], [Security], [Apply To]"

						ElseIf IncludeMembership = True Then
							Return "[Full Path],[Folder Path], [Sub-Folders], [Owner], [User Name],[Account Type],[Member of],[Access Type],[Inherited], [Security], [Apply To]"
						ElseIf IncludeMember = True Then
							Return "[Full Path],[Folder Path], [Sub-Folders], [Owner], [User Name],[Account Type],[Members],[Member Type],[Sub-Group Members],[Access Type],[Inherited], [Security], [Apply To]"

						ElseIf IncludeSID = True Then
							Return "[Full Path],[Folder Path], [Sub-Folders], [Owner], [User Name],[SID],[Account Type],[Access Type],[Inherited], [Security], [Apply To]"

						Else
							Return "[Full Path],[Folder Path],[Sub-Folders], [Owner], [User Name],[Account Type],[Access Type],[Inherited], [Security], [Apply To]"
						End If
					Else
						Return "[Full Path],[Folder Path], [Sub-Folders], [Owner], [User Name],[SID],[Account Type],[Member of],[Members],[Member Type],[Sub-Group Members],[Access Type],[Inherited], [Security], [Apply To]"
					End If

				' This label returns exactly the same strings as Report211 in every branch.
				Case "Report219"
					If IsSQLExport = False Then
						If IncludeMembership = True And IncludeSID = True And IncludeMember = True Then
							Return "[Full Path],[Folder Path], [Sub-Folders], [Owner], [User Name],[SID],[Account Type],[Member of],[Members],[Member Type],[Sub-Group Members],[Access Type],[Inherited], [Security], [Apply To]"

						ElseIf IncludeMembership = True And IncludeSID = True Then
							Return "[Full Path],[Folder Path], [Sub-Folders], [Owner], [User Name],[SID],[Account Type],[Member of],[Access Type],[Inherited], [Security], [Apply To]"
						ElseIf IncludeMembership = True And IncludeMember = True Then
							Return "[Full Path],[Folder Path], [Sub-Folders], [Owner], [User Name],[Account Type],[Member of],[Members],[Member Type],[Sub-Group Members],[Access Type],[Inherited], [Security], [Apply To]"
						ElseIf IncludeMember = True And IncludeSID = True Then
							Return "[Full Path],[Folder Path], [Sub-Folders], [Owner], [User Name],[SID],[Account Type],[Members],[Member Type],[Sub-Group Members],[Access Type],[Inherited], [Security], [Apply To]"

						ElseIf IncludeMembership = True Then
							Return "[Full Path],[Folder Path], [Sub-Folders], [Owner], [User Name],[Account Type],[Member of],[Access Type],[Inherited], [Security], [Apply To]"
						ElseIf IncludeMember = True Then
							Return "[Full Path],[Folder Path], [Sub-Folders], [Owner], [User Name],[Account Type],[Members],[Member Type],[Sub-Group Members],[Access Type],[Inherited], [Security], [Apply To]"

						ElseIf IncludeSID = True Then
							Return "[Full Path],[Folder Path], [Sub-Folders], [Owner], [User Name],[SID],[Account Type],[Access Type],[Inherited], [Security], [Apply To]"

						Else
							Return "[Full Path],[Folder Path],[Sub-Folders], [Owner], [User Name],[Account Type],[Access Type],[Inherited], [Security], [Apply To]"
						End If
					Else
						Return "[Full Path],[Folder Path], [Sub-Folders], [Owner], [User Name],[SID],[Account Type],[Member of],[Members],[Member Type],[Sub-Group Members],[Access Type],[Inherited], [Security], [Apply To]"
					End If
				' Files and folders variant led by user name. Unlike Report222, Member of and the
				' member columns come after Access Type instead of before it. The flag order is
				' the same: all three, then the pairs, then the singles.
				Case "Report223"
					If IsSQLExport = False Then
						If IncludeMembership = True And IncludeSID = True And IncludeMember = True Then
							' All three flags give 16 columns: 11 base, plus SID, Member of, and
							' the three member columns.
							Return "[User Name],[Full Path], [Folder/File Path], [Folder/File Name], [Folder/File Type], [Owner], [SID],[Account Type],[Access Type],[Member of],[Members],[Member Type],[Sub-Group Members],[Inherited],[Security], [Apply To]"

						ElseIf IncludeMembership = True And IncludeSID = True Then
							Return "[User Name],[Full Path], [Folder/File Path], [Folder/File Name], [Folder/File Type], [Owner],[SID],[Account Type],[Access Type],[Member of], [Inherited],[Security], [Apply To]"
						ElseIf IncludeMembership = True And IncludeMember = True Then
							Return "[User Name],[Full Path], [Folder/File Path], [Folder/File Name], [Folder/File Type], [Owner], [Account Type],[Access Type],[Member of],[Members],[Member Type],[Sub-Group Members],[Inherited],[Security], [Apply To]"
						ElseIf IncludeMember = True And IncludeSID = True Then
							Return "[User Name],[Full Path], [Folder/File Path], [Folder/File Name], [Folder/File Type], [Owner], [SID],[Account Type],[Access Type],[Members],[Member Type],[Sub-Group Members],[Inherited],[Security], [Apply To]"

						ElseIf IncludeMembership = True Then
							Return "[User Name],[Full Path], [Folder/File Path], [Folder/File Name], [Folder/File Type], [Owner],[Account Type],[Access Type],[Member of],[Inherited],[Security], [Apply To]"
						ElseIf IncludeMember = True Then
							Return "[User Name],[Full Path], [Folder/File Path], [Folder/File Name], [Folder/File Type], [Owner],[Account Type],[Access Type],[Members],[Member Type],[Sub-Group Members],[Inherited],[Security], [Apply To]"
						ElseIf IncludeSID = True Then
							Return "[User Name],[Full Path], [Folder/File Path], [Folder/File Name], [Folder/File Type], [Owner], [SID],[Account Type],[Access Type],[Inherited],[Security], [Apply To]"

						Else
							Return "[User Name],[Full Path], [Folder/File Path], [Folder/File Name], [Folder/File Type], [Owner],[Account Type],[Access Type], [Inherited],[Security], [Apply To]"
						End If
					Else
						Return "[User Name],[Full Path], [Folder/File Path], [Folder/File Name], [Folder/File Type], [Owner], [SID],[Account Type],[Access Type],[Member of],[Members],[Member Type],[Sub-Group Members],[Inherited],[Security], [Apply To]"
					End If
				' Path-led version of Report223, with User Name after Owner and the same placement
				' of the optional columns.
				Case "Report212"
					If IsSQLExport = False Then
						If IncludeMembership = True And IncludeSID = True And IncludeMember = True Then
							Return "[Full Path],[Folder/File Path], [Folder/File Name], [Folder/File Type], [Owner],[User Name],[SID],[Account Type],[Access Type],[Member of],[Members],[Member Type],[Sub-Group Members],[Inherited], [Security], [Apply To]"

						ElseIf IncludeMembership = True And IncludeSID = True Then
							Return "[Full Path],[Folder/File Path], [Folder/File Name], [Folder/File Type], [Owner],[User Name],[SID],[Account Type],[Access Type],[Member of],[Inherited], [Security], [Apply To]"
						ElseIf IncludeMembership = True And IncludeMember = True Then
							Return "[Full Path],[Folder/File Path], [Folder/File Name], [Folder/File Type], [Owner],[User Name],[Account Type],[Access Type],[Member of],[Members],[Member Type],[Sub-Group Members],[Inherited], [Security], [Apply To]"
						ElseIf IncludeMember = True And IncludeSID = True Then
							Return "[Full Path],[Folder/File Path], [Folder/File Name], [Folder/File Type], [Owner],[User Name],[SID],[Account Type],[Access Type],[Members],[Member Type],[Sub-Group Members],[Inherited], [Security], [Apply To]"

						ElseIf IncludeMembership = True Then
							Return "[Full Path],[Folder/File Path], [Folder/File Name], [Folder/File Type], [Owner],[User Name],[Account Type],[Access Type],[Member of],[Inherited], [Security], [Apply To]"
						ElseIf IncludeMember = True Then
							Return "[Full Path],[Folder/File Path], [Folder/File Name], [Folder/File Type], [Owner],[User Name],[Account Type],[Access Type],[Members],[Member Type],[Sub-Group Members],[Inherited], [Security], [Apply To]"
						ElseIf IncludeSID = True Then
							Return "[Full Path],[Folder/File Path], [Folder/File Name], [Folder/File Type], [Owner],[User Name],[SID],[Account Type],[Access Type],[Inherited], [Security], [Apply To]"

						Else
							Return "[Full Path],[Folder/File Path], [Folder/File Name], [Folder/File Type], [Owner],[User Name],[Account Type],[Access Type],[Inherited], [Security], [Apply To]"
						End If
					Else
						Return "[Full Path],[Folder/File Path], [Folder/File Name], [Folder/File Type], [Owner],[User Name],[SID],[Account Type],[Access Type],[Member of],[Members],[Member Type],[Sub-Group Members],[Inherited], [Security], [Apply To]"
					End If

				' The label contains a space, so only a tab name of "Reports-Report 18" reaches
				' this branch.
				Case "Report 18"
					Return "[Full Path],[Folder/File Path],[Folder/File Name],[Folder/File Type],[Owner]"
				' This list has no flag checks and always includes both Inherited and the combined
				' type column.
				Case "Report213"
					Return "[Full Path],[Folder Path], [Sub-Folders], [Owner], [User Name], [Account Type], [Access Type], [Security], [Inherited], [Apply To],[Type(Inherited & Explicit)]"

				' Effective permission reports take only IncludeMember; the SID and membership
				' flags do not change them.
				Case "Report214"
					' IncludeMember inserts Members, Member Type and Sub-Group Members after
					' Account Type: 11 columns with it, 8 without.
					If IncludeMember = True Then
						Return "[Full Path],[Folder Path], [Sub-Folders], [Owner], [User/Group Name], [Account Type],[Members],[Member Type],[Sub-Group Members], [Type (Inherited & Explicit)],[Effective Permissions]"
					Else
						Return "[Full Path],[Folder Path], [Sub-Folders], [Owner], [User/Group Name], [Account Type], [Type (Inherited & Explicit)],[Effective Permissions]"
					End If
				Case "Report224"
					If IncludeMember = True Then
						Return "[User/Group Name],[Full Path], [Folder Path], [Sub-Folders], [Owner], [Account Type],[Members],[Member Type],[Sub-Group Members],[Type (Inherited & Explicit)],[Effective Permissions]"
					Else
						Return "[User/Group Name],[Full Path], [Folder Path], [Sub-Folders], [Owner], [Account Type], [Type (Inherited & Explicit)],[Effective Permissions]"
					End If

				' Report215 and Report225 apply the same IncludeMember rule to folder/file paths.
				' They differ only in whether Full Path or User/Group Name comes first.
				Case "Report215"
					If IncludeMember = True Then
						Return "[Full Path],[Folder/File Path], [Folder/File Name], [Folder/File Type], [Owner], [User/Group Name], [Account Type],[Members],[Member Type],[Sub-Group Members],[Type (Inherited & Explicit)],[Effective Permissions]"
					Else
						Return "[Full Path],[Folder/File Path], [Folder/File Name], [Folder/File Type], [Owner], [User/Group Name], [Account Type], [Type (Inherited & Explicit)],[Effective Permissions]"
					End If

				Case "Report225"
					If IncludeMember = True Then
						Return "[User/Group Name],[Full Path], [Folder/File Path], [Folder/File Name], [Folder/File Type], [Owner], [Account Type],[Members],[Member Type],[Sub-Group Members], [Type (Inherited & Explicit)],[Effective Permissions]"
					Else
						Return "[User/Group Name],[Full Path], [Folder/File Path], [Folder/File Name], [Folder/File Type], [Owner], [Account Type], [Type (Inherited & Explicit)],[Effective Permissions]"
					End If

				' Report226 and Report216 return identical policy column lists.
				Case "Report226"
					Return "[Folder Path], [Sub-Folders], [Owner], [Applied Policy], [User Name], [Account Type], [Access Limited by], [Security]"
				Case "Report216"
					Return "[Folder Path], [Sub-Folders], [Owner], [Applied Policy], [User Name], [Account Type], [Access Limited by], [Security]"

				' Lists policy rules by domain, policy and rule, with no path columns.
				Case "Report217"
					Return "[Domain Name], [Policy Name], [Rule Name] , [Rule Condition],[User Name] , [Access Type], [Security]"
					'--Included the Rule Details fields in DACLs-Access Rule report----
				Case "Report218"
					' Only the folder and its applied policy, with no user rows.
					Return "[Folder Path], [Sub-Folders], [Owner], [Applied Policy]"
				' Report257 and Report258 return the same change listing, which includes Change
				' Type and Color Type.
				Case "Report257"
					Return "[Folder Path],[Sub-Folders],[User Name],[Permissions],[Access Type],[Inherited],[Apply To],[Change Type],[Color Type]"
				Case "Report258"
					Return "[Folder Path],[Sub-Folders],[User Name],[Permissions],[Access Type],[Inherited],[Apply To],[Change Type],[Color Type]"
				' Object-typed access reports from here down insert the three member columns after
				' Account Type when IncludeMember is set.
				Case "Report231"
					If IncludeMember = True Then
						Return "[Full Path],[Folder Path],  [Sub-Folders], [Object Type], [Owner], [User Name],[Account Type],[Members],[Member Type],[Sub-Group Members],[Access Type], [Security], [Apply To]"
					Else
						Return "[Full Path],[Folder Path],  [Sub-Folders], [Object Type], [Owner], [User Name],[Account Type],[Access Type],[Security], [Apply To]"
					End If
				Case "Report232"
					If IncludeMember = True Then
						Return "[Full Path],[Folder Path],  [Sub-Folders], [Object Type], [Owner], [User Name],[Account Type],[Members],[Member Type],[Sub-Group Members],[Access Type],[Security], [Apply To]"
					Else
						Return "[Full Path],[Folder Path],  [Sub-Folders], [Object Type], [Owner], [User Name],[Account Type],[Access Type],[Security], [Apply To]"
					End If
				' Unlike its neighbours, this list has no Account Type column.
				Case "Report233" 'RH34

					Return "[Full Path],[Folder Path],  [Sub-Folders], [Object Type], [Owner], [User Name], [Access Type],[Inherited], [Security], [Apply To]"
				Case "Report234" 'RH35

					Return "[Full Path],[Folder Path],  [Sub-Folders], [Object Type], [Owner], [User Name],[Account Type],[Access Type],[Inherited], [Security], [Apply To]"
				Case "Report235"
					If IncludeMember = True Then
						Return "[Full Path],[Folder Path],  [Sub-Folders], [Object Type], [Owner], [User Name],[Account Type],[Members],[Member Type],[Sub-Group Members],[Inherited], [Security], [Apply To]"
					Else
						Return "[Full Path],[Folder Path],  [Sub-Folders], [Object Type], [Owner], [User Name],[Account Type],[Inherited], [Security], [Apply To]"
					End If

				Case "Report236"
					If IncludeMember = True Then
						Return "[Full Path],[Folder Path],  [Sub-Folders], [Object Type], [Owner], [User Name],[Account Type],[Members],[Member Type],[Sub-Group Members],[Access Type],[Inherited], [Security], [Apply To]"
					Else
						Return "[Full Path],[Folder Path],  [Sub-Folders], [Object Type], [Owner], [User Name],[Account Type],[Access Type],[Inherited], [Security], [Apply To]"
					End If
					'Included the InheritedFrom field in Files And Folders Access Control Report
				Case "Report237"
					Return "[Full Path],[Folder Path], [Sub-Folders], [Object Type], [Owner], [User Name], [Account Type], [Access Type], [Security], [Inherited], [Apply To],[Inherited From]"
				' Effective permission layout with Object Type, and the same IncludeMember switch
				' as Report214.
				Case "Report238"
					If IncludeMember = True Then
						Return "[Full Path],[Folder Path], [Sub-Folders], [Object Type], [Owner], [User/Group Name], [Account Type],[Members],[Member Type],[Sub-Group Members],[Type (Inherited & Explicit)],[Effective Permissions]"
					Else
						Return "[Full Path],[Folder Path], [Sub-Folders], [Object Type], [Owner], [User/Group Name], [Account Type], [Type (Inherited & Explicit)],[Effective Permissions]"
					End If
				Case "Report239"
					Return "[Full Path],[Folder Path],  [Sub-Folders], [Object Type], [Owner], [User Name],[Account Type],[Access Type],[Inherited], [Security], [Apply To]"
				Case "Report240"
					If IncludeMember = True Then
						Return "[Full Path],[Folder Path],  [Sub-Folders], [Object Type], [Owner], [User Name],[Account Type],[Members],[Member Type],[Sub-Group Members],[Access Type],[Inherited],[Security], [Apply To]"
					Else
						Return "[Full Path],[Folder Path],  [Sub-Folders], [Object Type], [Owner], [User Name],[Account Type],[Access Type],[Inherited],[Security], [Apply To]"
					End If
				' Every other label yields columns only for the search and audit reports; any
				' other report gets an empty list.
				Case Else
					'--Included the Advanced and Basic Permissions in Search and Audittrail Report---
					If IsSearchReport Then

						' When ExactPermissions is False, the extra permission columns may be
						' added. The checks run in order: AdvancedPermissions, then
						' BasicPermissions, then CommonPermissions. The first non-empty collection
						' decides the result.
						If Me.ExactPermissions = False Then
							' With advanced permissions chosen, the result depends on
							' AuditReportInfoSelection. If it exists and holds permissions,
							' Additional Permissions is added. If it exists but is empty, plain
							' Permissions is used. If it is Nothing, Special Permissions columns
							' are used.
							If AdvancedPermissions.Count > 0 Then
								If AuditReportInfoSelection IsNot Nothing Then
									If AuditReportInfoSelection.Permissions.Count > 0 Then
										Return "[Full Path],[Folder/File Path],[Object Type],[Folder/File Name],[Permissions],[Additional Permissions],[Access Control Type],[Inherited], [Owner], [User/Group Name],[SID]"
									Else
										Return "[Full Path],[Folder/File Path],[Object Type],[Folder/File Name],[Permissions],[Access Control Type],[Inherited], [Owner], [User/Group Name],[SID]"
									End If
								Else
									Return "[Full Path],[Folder/File Path],[Object Type],[Folder/File Name],[Special Permissions],[Special Extra Permissions],[Access Control Type],[Inherited], [Owner], [User/Group Name],[SID]"
								End If
							ElseIf BasicPermissions.Count > 0 Then
								' Basic permissions add an Extra Permissions column next to
								' Permissions.
								Return "[Full Path],[Folder/File Path],[Object Type],[Folder/File Name],[Permissions],[Extra Permissions],[Access Control Type],[Inherited], [Owner], [User/Group Name],[SID]"
							ElseIf CommonPermissions.Count > 0 Then
								' Common permissions use only the plain Permissions column.
								Return "[Full Path],[Folder/File Path],[Object Type],[Folder/File Name],[Permissions],[Access Control Type],[Inherited], [Owner], [User/Group Name],[SID]"
							Else
								' With no permission collection filled, non-audit reports always
								' return here, choosing Permissions or Special Permissions through
								' IsBasic.
								If IsAuditReport = False Then
									'--- Files and Folders Access- Crystal report not showing the security information when set to special permissions
									If Me.IsBasic Then
										Return "[Full Path],[Folder/File Path],[Object Type],[Folder/File Name],[Permissions],[Access Control Type],[Inherited], [Owner], [User/Group Name],[SID]"
									Else
										Return "[Full Path],[Folder/File Path],[Object Type],[Folder/File Name],[Special Permissions],[Access Control Type],[Inherited], [Owner], [User/Group Name],[SID]"
									End If
								End If
								' Audit reports follow the AuditReportInfoSelection rule. When it
								' is Nothing, no branch returns and the property gives Nothing.
								If IsAuditReport = True Then
									If AuditReportInfoSelection IsNot Nothing Then
										If AuditReportInfoSelection.Permissions.Count > 0 Then
											Return "[Full Path],[Folder/File Path],[Object Type],[Folder/File Name],[Permissions],[Additional Permissions],[Access Control Type],[Inherited], [Owner], [User/Group Name],[SID]"
										Else
											Return "[Full Path],[Folder/File Path],[Object Type],[Folder/File Name],[Permissions],[Access Control Type],[Inherited], [Owner], [User/Group Name],[SID]"
										End If
									End If
								End If

							End If
						Else
							' ExactPermissions mirrors the branches above but never adds
							' Additional or Extra columns. Apart from the Special Permissions
							' cases, every path returns the same 10-column list.
							If AdvancedPermissions.Count > 0 Then
								If AuditReportInfoSelection IsNot Nothing Then
									If AuditReportInfoSelection.Permissions.Count > 0 Then
										Return "[Full Path],[Folder/File Path],[Object Type],[Folder/File Name],[Permissions],[Access Control Type],[Inherited], [Owner], [User/Group Name],[SID]"
									Else
										Return "[Full Path],[Folder/File Path],[Object Type],[Folder/File Name],[Permissions],[Access Control Type],[Inherited], [Owner], [User/Group Name],[SID]"
									End If
								Else
									Return "[Full Path],[Folder/File Path],[Object Type],[Folder/File Name],[Special Permissions],[Access Control Type],[Inherited], [Owner], [User/Group Name],[SID]"
								End If
							ElseIf BasicPermissions.Count > 0 Then
								Return "[Full Path],[Folder/File Path],[Object Type],[Folder/File Name],[Permissions],[Access Control Type],[Inherited], [Owner], [User/Group Name],[SID]"
							ElseIf CommonPermissions.Count > 0 Then
								Return "[Full Path],[Folder/File Path],[Object Type],[Folder/File Name],[Permissions],[Access Control Type],[Inherited], [Owner], [User/Group Name],[SID]"
							Else
								' Same IsBasic choice as the non-exact path.
								If IsAuditReport = False Then
									'--- Files and Folders Access- Crystal report not showing the security information when set to special permissions
									If Me.IsBasic Then
										Return "[Full Path],[Folder/File Path],[Object Type],[Folder/File Name],[Permissions],[Access Control Type],[Inherited], [Owner], [User/Group Name],[SID]"
									Else
										Return "[Full Path],[Folder/File Path],[Object Type],[Folder/File Name],[Special Permissions],[Access Control Type],[Inherited], [Owner], [User/Group Name],[SID]"
									End If
								End If
								' As above, an audit report with no AuditReportInfoSelection falls
								' through and returns Nothing.
								If IsAuditReport = True Then
									If AuditReportInfoSelection IsNot Nothing Then
										If AuditReportInfoSelection.Permissions.Count > 0 Then
											Return "[Full Path],[Folder/File Path],[Object Type],[Folder/File Name],[Permissions],[Access Control Type],[Inherited], [Owner], [User/Group Name],[SID]"
										Else
											Return "[Full Path],[Folder/File Path],[Object Type],[Folder/File Name],[Permissions],[Access Control Type],[Inherited], [Owner], [User/Group Name],[SID]"
										End If
									End If
								End If

							End If

						End If
					Else
						' Unknown labels outside search reports give an empty column list, not
						' Nothing.
						Return String.Empty
					End If


			End Select


		End Get

	End Property

	
#End Region

End Class
#End Region
