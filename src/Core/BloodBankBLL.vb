Imports Cylaza.Mediware.CAS.Domain
Imports Npgsql

Namespace Cylaza.Mediware.CAS.Core

    ''' <summary>
    ''' Every read goes through Query, which opens and closes its own connection; only the save
    ''' shares one connection and one transaction across its statements.
    ''' </summary>
    Public Class BloodBankBLL

        Public Function GetBloodBankParaMeterSettings(ByVal hoCode As String) As BloodBankParamSetingDTO
            Dim settings As New BloodBankParamSetingDTO
            ' Only the first row's first column is read, so when the HoCode has no parameter row
            ' the settings come back with BagGenerationType still Nothing.
            Dim table As DataTable = Query("SELECT bag_generation_type FROM bb_parameter WHERE hocode = @p0", hoCode)
            If table.Rows.Count > 0 Then settings.BagGenerationType = table.Rows(0)(0).ToString
            Return settings
        End Function

        ''' <summary>The picker lists: Code, Name, Info1 and Info2 (a component's expiry days; a supplier's address and phone).</summary>
        Public Function GetMasterList(ByVal list As String) As DataTable
            ' Every list has the same four columns, Code, Name, Info1 and Info2, with blank text
            ' filling the info columns a table lacks, so one picker can show any of them.
            Select Case list
                Case "component"
                    Return Query("SELECT code AS ""Code"", name AS ""Name"", expiry_days::text AS ""Info1"", '' AS ""Info2"" FROM bb_component ORDER BY name")
                Case "supplier"
                    Return Query("SELECT code AS ""Code"", name AS ""Name"", address AS ""Info1"", phone AS ""Info2"" FROM bb_supplier ORDER BY name")
                Case "bloodgroup", "type", "rack", "labtech"
                    ' The list name is joined into the SQL only after matching one of these four
                    ' fixed names, so the table read is bb_bloodgroup, bb_type, bb_rack or
                    ' bb_labtech; for example "rack" reads bb_rack.
                    Return Query("SELECT code AS ""Code"", name AS ""Name"", '' AS ""Info1"", '' AS ""Info2"" FROM bb_" & list & " ORDER BY name")
            End Select
            ' Any other name, a blank one included, ends here instead of reaching the database.
            Throw New ArgumentException("Unknown list " & list)
        End Function

        ''' <summary>The stored opening and bulk stock entries of a HoCode; blank filters and an empty date do not filter.</summary>
        Public Function RetrieveBulkStocks(ByVal stockID As String, ByVal entryDate As Date, ByVal labTech As String, ByVal supplier As String, ByVal hoCode As String) As DataTable
            ' Values bind in order: @p0 HoCode, @p1 the trimmed stock ID compared as text, @p2 the
            ' date or NULL, and @p3 and @p4 name fragments matched case-insensitively anywhere, so
            ' "cen" finds "Centre". Category OS shows as Opening Stock and any other code as Bulk
            ' Stock. The LEFT JOINs keep entries without a technician or supplier, but a non-blank
            ' name filter drops them, since a NULL name fails ILIKE.
            Return Query("SELECT s.stock_id AS ""StockID"", CASE s.category WHEN 'OS' THEN 'Opening Stock' ELSE 'Bulk Stock' END AS ""Category"", " &
                         "s.entry_date AS ""EntryDate"", t.name AS ""LabTech"", s.tech_code AS ""TechCode"", p.name AS ""SupplierName"", " &
                         "s.supplier_code AS ""SupplierCode"", p.address AS ""SupplierAddress"", p.phone AS ""SupplierPhone"" " &
                         "FROM bb_stock s LEFT JOIN bb_labtech t ON t.code = s.tech_code LEFT JOIN bb_supplier p ON p.code = s.supplier_code " &
                         "WHERE s.hocode = @p0 AND (@p1 = '' OR s.stock_id::text = @p1) AND (@p2::date IS NULL OR s.entry_date = @p2::date) " &
                         "AND (@p3 = '' OR t.name ILIKE '%' || @p3 || '%') AND (@p4 = '' OR p.name ILIKE '%' || @p4 || '%') ORDER BY s.stock_id",
                         hoCode, Trim(stockID), DateOrNull(entryDate), Trim(labTech), Trim(supplier))
        End Function

        ''' <summary>An entry's bags in their order, dates as the text that the page parses again on save.</summary>
        Public Function RetriveBulkStockDetailsOfBags(ByVal stockID As Integer, ByVal hoCode As String) As DataTable
            ' Joining bb_stock ties the bags to the HoCode, so a stock ID of another HoCode yields
            ' no rows. Expiry comes as day/month/year, bleeding time as 12-hour time with AM or
            ' PM, and screening codes other than Y or N as NULL.
            Return Query("SELECT b.blood_group AS ""BloodGroupCode"", g.name AS ""BloodGroupName"", c.name AS ""ComponentName"", b.component AS ""ComponentCode"", " &
                         "t.name AS ""TypeName"", b.type_code AS ""TypeCode"", b.bag_no AS ""BagNo"", b.segment_no AS ""SegmentNo"", b.lot_no AS ""LotNo"", " &
                         "b.blood_volume AS ""BloodVolume"", CASE b.osob_screening WHEN 'Y' THEN 'Yes' WHEN 'N' THEN 'No' END AS ""ScreenStatus"", " &
                         "to_char(b.expiry_date, 'DD/MM/YYYY') AS ""ExpiryDate"", to_char(b.bleeded_date, 'DD/MM/YYYY HH12:MI:SS AM') AS ""BleededDate"", " &
                         "b.expiry_period_days AS ""ExpiryPeriodDays"", r.name AS ""RackName"", b.rack AS ""RackCode"", b.remarks AS ""Remarks"" " &
                         "FROM bb_stock_bag b JOIN bb_stock s ON s.stock_id = b.stock_id LEFT JOIN bb_bloodgroup g ON g.code = b.blood_group " &
                         "LEFT JOIN bb_component c ON c.code = b.component LEFT JOIN bb_type t ON t.code = b.type_code LEFT JOIN bb_rack r ON r.code = b.rack " &
                         "WHERE b.stock_id = @p0 AND s.hocode = @p1 ORDER BY b.sort_order", stockID, hoCode)
        End Function

        Public Function checkFinalbagnumberExist(ByVal finalBagNo As String) As Boolean
            ' Matches the final bag number against every stored bag, whatever its entry or HoCode;
            ' True as soon as one row exists.
            Return Query("SELECT 1 FROM bb_stock_bag WHERE final_bag_no = @p0", finalBagNo).Rows.Count > 0
        End Function

        ''' <summary>"Y" when a stored bag has this bare bag number, else "N".</summary>
        Public Function ConfirmWhetherBagNumExists(ByVal bagNo As String, ByVal mode As String, ByVal code As String) As Object
            ' Compares bag_no, the number a line was stored under, not final_bag_no, again over
            ' all entries and HoCodes.
            Return If(Query("SELECT 1 FROM bb_stock_bag WHERE bag_no = @p0", bagNo).Rows.Count > 0, "Y", "N")
        End Function

        ''' <summary>
        ''' Inserts a new entry when stockId is blank or 0, else updates that entry: removed lines are deleted,
        ''' lines added in this session inserted and edited stored lines updated. True when saved.
        ''' </summary>
        Public Function InsertBloodComponentsSeperated(ByVal header As BloodBankComponentSeperationHEADERDto, ByVal stockId As String, ByVal category As String,
                                                       ByVal isBleeding As Boolean, ByVal bleedCode As String, ByVal donorCode As String, ByVal isSeparation As Boolean,
                                                       ByVal hoCode As String) As Object
            ' Any failure, from connecting to the last statement, lands in the Catch, is logged
            ' and becomes False, so callers see no exception.
            Try
                ' Leaving the Using without Commit disposes the transaction uncommitted, which
                ' rolls it back, so a failed save leaves neither a header nor some of its bags.
                Using connection As NpgsqlConnection = Connect(), transaction As NpgsqlTransaction = connection.BeginTransaction()
                    ' Val gives 0 for a blank or non-numeric ID, so "" inserts a new entry while
                    ' "17" updates entry 17.
                    Dim isNew As Boolean = Val(stockId) = 0
                    If isNew Then
                        ' RETURNING hands back the new stock_id, which replaces stockId so every
                        ' bag below is tied to it; NULLIF stores a blank technician or supplier
                        ' code as NULL.
                        stockId = Command(connection, transaction, "INSERT INTO bb_stock (category, entry_date, tech_code, supplier_code, user_code, hocode) " &
                                          "VALUES (@p0, @p1::date, NULLIF(@p2, ''), NULLIF(@p3, ''), @p4, @p5) RETURNING stock_id",
                                          {category, header.ProcessDate, header.ProcessBy, header.Suppler, header.UserCode, hoCode}).ExecuteScalar().ToString
                    Else
                        ' The update is limited to the given HoCode; the bag lines are handled
                        ' afterwards by the same loop as for a new entry.
                        Command(connection, transaction, "UPDATE bb_stock SET category = @p0, entry_date = @p1::date, tech_code = NULLIF(@p2, ''), " &
                                "supplier_code = NULLIF(@p3, ''), user_code = @p4 WHERE stock_id = @p5 AND hocode = @p6",
                                {category, header.ProcessDate, header.ProcessBy, header.Suppler, header.UserCode, CInt(stockId), hoCode}).ExecuteNonQuery()
                    End If
                    ' A Nothing ComponentList makes For Each throw, which rolls back the header
                    ' statement and returns False.
                    For Each bag As BloodBankComponentSeperationDETAILDto In header.ComponentList
                        ' One array feeds all three statements, so positions are fixed: @p0 stock
                        ' ID, @p1 FinalBagNo_org as the bag_no key, @p6 FinalBagNo as
                        ' final_bag_no; unset dates become NULL through DateOrNull.
                        Dim values() As Object = {CInt(stockId), bag.FinalBagNo_org, bag.SortOrder, bag.BloodGroup, bag.Component, bag.Type, bag.FinalBagNo,
                                                  bag.SegmentNo, bag.LotNo, bag.BloodVolume, bag.BloodPer, bag.OSOBScreening, DateOrNull(bag.ExpiryDate),
                                                  bag.ExpiryPeriodDays, bag.Rack, bag.Remarks, DateOrNull(bag.BleededDate)}
                        ' Removal is checked first, so a line marked removed is never inserted or
                        ' updated, whatever its other flags.
                        If bag.deletemode = "1" Then
                            ' A new entry has no stored bags, so nothing is deleted; in a stored
                            ' entry a removed line that was never saved deletes no row.
                            If Not isNew Then Command(connection, transaction, "DELETE FROM bb_stock_bag WHERE stock_id = @p0 AND bag_no = @p1", values).ExecuteNonQuery()
                        ElseIf isNew OrElse bag.savemode = "1" Then
                            Command(connection, transaction, "INSERT INTO bb_stock_bag (stock_id, bag_no, sort_order, blood_group, component, type_code, final_bag_no, " &
                                    "segment_no, lot_no, blood_volume, blood_per, osob_screening, expiry_date, expiry_period_days, rack, remarks, bleeded_date) " &
                                    "VALUES (@p0, @p1, @p2, @p3, @p4, @p5, @p6, @p7, @p8, @p9, @p10, @p11, @p12::date, @p13, @p14, @p15, @p16::timestamp)", values).ExecuteNonQuery()
                        ElseIf bag.editmode = "1" Then
                            ' Matched on stock ID and the original bag number, so the line keeps
                            ' its key even when FinalBagNo changes; lines with no flag set are
                            ' left as stored.
                            Command(connection, transaction, "UPDATE bb_stock_bag SET sort_order = @p2, blood_group = @p3, component = @p4, type_code = @p5, " &
                                    "final_bag_no = @p6, segment_no = @p7, lot_no = @p8, blood_volume = @p9, blood_per = @p10, osob_screening = @p11, " &
                                    "expiry_date = @p12::date, expiry_period_days = @p13, rack = @p14, remarks = @p15, bleeded_date = @p16::timestamp " &
                                    "WHERE stock_id = @p0 AND bag_no = @p1", values).ExecuteNonQuery()
                        End If
                    Next
                    ' Commit runs only after the header and every bag statement have succeeded.
                    transaction.Commit()
                End Using
                Return True
            Catch ex As Exception
                ' The message names this method, and the full exception text is written beside it.
                Call New GenFunction().AddToLogFile("Method : InsertBloodComponentsSeperated , Exception: " & ex.Message, ex, header.UserCode, "BB")
                Return False
            End Try
        End Function

        ''' <summary>
        ''' For a Date, Nothing means the default value, so an unset date becomes Nothing, which
        ''' Command binds as DBNull; CType boxes a set date so both branches of If are Object.
        ''' </summary>
        Private Shared Function DateOrNull(ByVal value As Date) As Object
            Return If(value = Nothing, Nothing, CType(value, Object))
        End Function

    End Class

End Namespace
