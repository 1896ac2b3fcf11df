Imports Cylaza.Mediware.CAS.Core

Namespace Cylaza.Mediware.CAS.Domain

    ''' <summary>Reads and writes the laundry module's dress making requests to tailors.</summary>
    Public Class LaundryBLL

        ''' <summary>
        ''' The one form name CheckForm accepts; both search-result loaders throw for any other
        ''' name.
        ''' </summary>
        Private Const DressMakingRequestTailorHDR As String = "DressMakingRequestTailorHDR"
        ''' <summary>
        ''' The DOC_TYPE key of the LL_DOCNUMBER row that holds the last request number; the save
        ''' raises that row and the next-number query reads it.
        ''' </summary>
        Public Const DressMakingDocType As Integer = 5

        ''' <summary>The HO's laundry parameter: "N" when cancellation reasons are typed instead of picked.</summary>
        Public Function LoadParameterForLaundry(ByVal hoCode As String) As String
            ' A Nothing HO code is bound as an empty string. Only the first matching row is read,
            ' so with several rows for one HO the result depends on database order.
            Dim dt As DataTable = Query("SELECT PRM_CANCELFROMMASTER FROM LL_PARAMETER WHERE PRM_MHCODE = @ho", "ho", If(hoCode, ""))
            ' With no parameter row the result is an empty string rather than Nothing, so callers
            ' can compare it with "N" without a null check.
            Return If(dt.Rows.Count = 0, "", CStr(dt.Rows(0)(0)))
        End Function

        Public Function LoadCancelationReasonForLaundry() As DataTable
            ' Code and description pairs, ordered by code, for filling the master list of
            ' cancellation reasons.
            Return Query("SELECT RS_CODE, RSC_DESC FROM LL_CANCELREASON ORDER BY RS_CODE")
        End Function

        Public Function GetNextDocNoDressMakingRequestTailor(ByVal docType As Integer) As Integer
            ' The next number is the highest DOC_LASTNO for the type plus one. For example, a
            ' stored 41 gives 42, and COALESCE gives 1 when the type has no row. The read reserves
            ' nothing; only a save raises DOC_LASTNO.
            Return CInt(Query("SELECT COALESCE(MAX(DOC_LASTNO), 0) + 1 FROM LL_DOCNUMBER WHERE DOC_TYPE = @type", "type", docType).Rows(0)(0))
        End Function

        Public Function GetHeaderSearchResult(ByVal serialNo As Integer, ByVal formName As String) As DataTable
            ' Runs before the query, so a wrong form name throws ArgumentException without
            ' touching the database.
            CheckForm(formName)
            ' The inner join with LL_TAILOR means a header whose tailor code has no tailor row
            ' returns no rows at all.
            Return Query("SELECT h.DMRN_SERIAL, h.DMRD_REFDATE, t.TLR_NAME AS TAILORNAME, h.DMRC_TLR_CODE, h.DMRC_REMARKS " &
                         "FROM LL_DRESSMAKINGREQ_HDR h JOIN LL_TAILOR t ON t.TLR_CODE = h.DMRC_TLR_CODE WHERE h.DMRN_SERIAL = @no", "no", serialNo)
        End Function

        ''' <summary>The request's items in the item list's columns; the last two arguments select nothing here.</summary>
        Public Function GetDtlsSearchResult(ByVal serialNo As Integer, ByVal formName As String, ByVal fromDate As Object, ByVal toDate As Object) As DataTable
            CheckForm(formName)
            ' The aliases are quoted because PostgreSQL folds unquoted identifiers to lower case;
            ' callers read the columns by these mixed-case names. Lines come ordered by listing
            ' number.
            Return Query("SELECT d.DRN_LISTINGNO AS ""SLno"", d.DRC_ITEM AS ""ItemCode"", i.ITM_NAME AS ""ItemName"", d.DRN_QTY AS ""RequiredQty"", " &
                         "i.ITM_TAILORINGRATE AS ""TailoringRate"", d.DRN_TOTREQUIREMENT AS ""RowMaterialQty"", d.DRN_REQPERITEM AS ""PrepQuantity"" " &
                         "FROM LL_DRESSMAKINGREQ_DTL d JOIN LL_ITEM i ON i.ITM_CODE = d.DRC_ITEM WHERE d.DRN_SERIAL = @no ORDER BY d.DRN_LISTINGNO", "no", serialNo)
        End Function

        ''' <summary>The lines of requests not cancelled; a blank filter ("", 0 or DateTime.MinValue) selects all.</summary>
        Public Function GetSearchGridDressMakingRequestTailor(ByVal tailorName As String, ByVal serialNo As Integer, ByVal refDate As DateTime, ByVal entryDate As DateTime) As DataTable
            ' Each filter is written as "blank OR match", so an empty tailor, a serial of 0, or a
            ' date equal to DateTime.MinValue.Date switches that test off. The tailor matches
            ' anywhere in the name and ignores case through ILIKE, so "ravi" finds "Ravi Kumar".
            ' Dates are compared on their .Date part only. There is one row per detail line,
            ' newest serial first.
            Return Query("SELECT h.DMRN_SERIAL AS ""DocNo"", h.DMRD_REFDATE AS ""RefDate"", h.DMRD_ENTRYDATE AS ""EntryDate"", t.TLR_NAME AS ""TailorName"", " &
                         "i.ITM_NAME AS ""ItemName"", d.DRN_QTY AS ""RequiredQty"", i.ITM_TAILORINGRATE AS ""Rate"" " &
                         "FROM LL_DRESSMAKINGREQ_HDR h JOIN LL_TAILOR t ON t.TLR_CODE = h.DMRC_TLR_CODE " &
                         "JOIN LL_DRESSMAKINGREQ_DTL d ON d.DRN_SERIAL = h.DMRN_SERIAL JOIN LL_ITEM i ON i.ITM_CODE = d.DRC_ITEM " &
                         "WHERE h.DMRC_CANCELLED = 'N' AND (@tailor = '' OR t.TLR_NAME ILIKE '%' || @tailor || '%') AND (@no = 0 OR h.DMRN_SERIAL = @no) " &
                         "AND (@ref = @none OR h.DMRD_REFDATE = @ref) AND (@entry = @none OR h.DMRD_ENTRYDATE = @entry) " &
                         "ORDER BY h.DMRN_SERIAL DESC, d.DRN_LISTINGNO",
                         "tailor", tailorName, "no", serialNo, "ref", refDate.Date, "entry", entryDate.Date, "none", DateTime.MinValue.Date)
        End Function

        ''' <summary>Stores the header and its lines in one transaction. The page doubles single quotes in
        ''' remarks and tailor as for a SQL literal; they are stored as typed.</summary>
        Public Function SaveLLdressMakingRequestTailor(ByVal hdr As LLdressMakingTailorRequestDtoHDR) As Boolean
            ' Using disposes the transaction. If any Execute throws before Commit, the transaction
            ' is rolled back and the exception reaches the caller, so no header is left without
            ' its lines or counter update.
            Using connection As NpgsqlConnection = Open(), transaction As NpgsqlTransaction = connection.BeginTransaction()
                ' Serial and reference numbers are Double in the DTO and go through CInt, which
                ' rounds. The date is stored without its time. Tailor and Remarks must not be
                ' Nothing because Replace is called on them; User and MhCode fall back to "". The
                ' Replace turns "O''Neil" back into "O'Neil".
                Execute(connection, transaction, "INSERT INTO LL_DRESSMAKINGREQ_HDR (DMRN_SERIAL, DMRN_REFNO, DMRD_REFDATE, DMRC_TLR_CODE, DMRC_REMARKS, DMRC_USER, DMRC_MHCODE) " &
                        "VALUES (@no, @ref, @date, @tailor, @remarks, @user, @ho)",
                        "no", CInt(hdr.SerialNo), "ref", CInt(hdr.ReferenceNo), "date", hdr.ReferenceDate.Date, "tailor", hdr.Tailor.Replace("''", "'"),
                        "remarks", hdr.Remarks.Replace("''", "'"), "user", If(hdr.User, ""), "ho", If(hdr.MhCode, ""))
                ' ItemList must not be Nothing; an empty list stores a header with no lines. Each
                ' line is stored under its own SerialNo, not the header's, so the caller has to
                ' give them the same value.
                For Each dtl As LLdressMakingTailorRequestDtoDTL In hdr.ItemList
                    ' Quantities and requirements are sent as Decimal through CDec, so a Double
                    ' 2.5 reaches the numeric column as 2.5.
                    Execute(connection, transaction, "INSERT INTO LL_DRESSMAKINGREQ_DTL (DRN_SERIAL, DRN_LISTINGNO, DRC_ITEM, DRN_QTY, DRC_TLR_CODE, DRN_REQPERITEM, DRN_TOTREQUIREMENT, DRC_MHCODE) " &
                            "VALUES (@no, @line, @item, @qty, @tailor, @per, @total, @ho)",
                            "no", CInt(dtl.SerialNo), "line", CInt(dtl.ListingNo), "item", dtl.Item, "qty", CDec(dtl.RequestedQty), "tailor", dtl.Tailor.Replace("''", "'"),
                            "per", CDec(dtl.DRN_REQPERITEM), "total", CDec(dtl.DRN_TOTREQUIREMENT), "ho", If(dtl.MhCode, ""))
                Next
                ' GREATEST only ever raises the counter: saving 42 over a stored 41 stores 42,
                ' while saving 40 leaves 41. When the type has no row, nothing is updated.
                Execute(connection, transaction, "UPDATE LL_DOCNUMBER SET DOC_LASTNO = GREATEST(DOC_LASTNO, @no) WHERE DOC_TYPE = @type",
                        "no", CInt(hdr.SerialNo), "type", DressMakingDocType)
                ' Commit comes after the header, the lines and the counter, so all three persist
                ' or none do.
                transaction.Commit()
            End Using
            ' Reached only after Commit; a failure arrives as an exception, never as False.
            Return True
        End Function

        ''' <summary>Marks a request cancelled with the user and the reason; False when it is missing or already cancelled.</summary>
        Public Function CancelDressMakingRequestHDR(ByVal serialNo As Integer, ByVal userCode As String, ByVal remark As String) As Boolean
            Using connection As NpgsqlConnection = Open()
                ' The DMRC_CANCELLED = 'N' condition makes a second cancel, or an unknown serial,
                ' change zero rows and return False. The cancel date comes from the database
                ' clock. As a single statement, it needs no transaction.
                Return Execute(connection, Nothing, "UPDATE LL_DRESSMAKINGREQ_HDR SET DMRC_CANCELLED = 'Y', DMRC_CANCELUSER = @user, DMRC_CANCELREMARKS = @remark, " &
                               "DMRD_CANCELDATE = now() WHERE DMRN_SERIAL = @no AND DMRC_CANCELLED = 'N'",
                               "user", If(userCode, ""), "remark", If(remark, ""), "no", serialNo) > 0
            End Using
        End Function

        ''' <summary>Tailors whose name holds the term, for the page's tailor lookups.</summary>
        Public Function LoadTailorsForLookup(ByVal term As String) As DataTable
            ' The term is joined into the ILIKE pattern, so an empty term matches every tailor.
            ' label is the field jQuery UI's autocomplete shows.
            Return Query("SELECT TLR_NAME AS label, TLR_CODE AS code FROM LL_TAILOR WHERE TLR_NAME ILIKE '%' || @term || '%' ORDER BY TLR_NAME", "term", term)
        End Function

        ''' <summary>Items whose name holds the term, with tailoring rate and per-item requirement, for the item lookup.</summary>
        Public Function LoadItemsForLookup(ByVal term As String) As DataTable
            ' Matching works as it does for tailors. The rate and the per-item requirement come
            ' along so that a single pick can fill the entry row.
            Return Query("SELECT ITM_NAME AS label, ITM_CODE AS code, ITM_TAILORINGRATE AS rate, ITM_REQPERITEM AS reqperitem FROM LL_ITEM " &
                         "WHERE ITM_NAME ILIKE '%' || @term || '%' ORDER BY ITM_NAME", "term", term)
        End Function

        Private Shared Sub CheckForm(ByVal formName As String)
            ' Guards GetHeaderSearchResult and GetDtlsSearchResult.
            If formName <> DressMakingRequestTailorHDR Then Throw New ArgumentException("No search for form " & formName)
        End Sub

    End Class

End Namespace
