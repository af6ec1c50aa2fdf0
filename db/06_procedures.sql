-- DSDBA stored procedures called from clsTaltavelSPs.
-- Status conventions follow the SQL the classes build (clsTaltavelLookups SubClauseOS_*):
--   sales orders SO and purchase orders PO are open in status UO (unauthorised), AO, PD, PS;
--   works orders WO are open in UA (unauthorised), A, IP; a line is live unless its status is
--   ZZ (cancelled) or D, and open while ISNULL(COMPLETE,'N') = 'N'.

-- usp_UpdateOnOrderCustomer: ITEMS.ON_ORDER_FROM_CUSTOMER for one item.
-- @as_recalc = 'Y' recalculates it from the open sales-order lines (ordered less delivered, with
-- returned goods owed again); otherwise @ad_quantity is added to the stored figure.
-- @DKI = 'Y' (dynamic kit items) also counts the item where it is a component (DOC_ITEM_COMPS)
-- of an open sales-order line. RETURN 0 on success, 1 when the item is unknown.
CREATE PROCEDURE dsdba.usp_UpdateOnOrderCustomer
    @as_item_id varchar(40),
    @as_document varchar(30) = '',
    @as_company varchar(10),
    @ad_quantity float = 0,
    @DKI varchar(1) = 'N',
    @as_recalc varchar(1) = 'N'
AS
BEGIN
    SET NOCOUNT ON
    DECLARE @ldQty float
    DECLARE @ldComp float
    IF NOT EXISTS (SELECT 'X' FROM DSDBA.ITEMS WHERE ITEM_ID = @as_item_id AND COMPANY = @as_company)
        RETURN 1
    IF ISNULL(@as_recalc, 'N') = 'Y'
    BEGIN
        SELECT @ldQty = ISNULL(SUM(DI.QUANTITY - ISNULL(DI.DELIVERED_QUANTITY, 0) + ISNULL(DI.RETURNED_QUANTITY, 0)), 0)
          FROM DSDBA.DOCUMENTS D
         INNER JOIN DSDBA.DOCUMENT_ITEMS DI
            ON DI.COMPANY = D.COMPANY
           AND DI.DOCUMENT_NO = D.DOCUMENT_NO
         WHERE D.COMPANY = @as_company
           AND DI.ITEM_ID = @as_item_id
           AND D.DOCUMENT_TYPE = 'SO'
           AND D.STATUS IN ('UO', 'AO', 'PD', 'PS')
           AND DI.STATUS NOT IN ('ZZ', 'D')
           AND ISNULL(DI.COMPLETE, 'N') = 'N'
           AND DI.QUANTITY > (ISNULL(DI.DELIVERED_QUANTITY, 0) - ISNULL(DI.RETURNED_QUANTITY, 0))
        IF ISNULL(@DKI, 'N') = 'Y'
        BEGIN
            SELECT @ldComp = ISNULL(SUM(C.QUANTITY), 0)
              FROM DSDBA.DOCUMENTS D
             INNER JOIN DSDBA.DOCUMENT_ITEMS DI
                ON DI.COMPANY = D.COMPANY
               AND DI.DOCUMENT_NO = D.DOCUMENT_NO
             INNER JOIN DSDBA.DOC_ITEM_COMPS C
                ON C.COMPANY = DI.COMPANY
               AND C.DOCUMENT_NO = DI.DOCUMENT_NO
               AND C.ITEM_ID = DI.ITEM_ID
               AND C.REPLICA_ITEM_SEQ = DI.REPLICA_ITEM_SEQ
             WHERE D.COMPANY = @as_company
               AND C.SOURCE_ITEM_ID = @as_item_id
               AND D.DOCUMENT_TYPE = 'SO'
               AND D.STATUS IN ('UO', 'AO', 'PD', 'PS')
               AND DI.STATUS NOT IN ('ZZ', 'D')
               AND ISNULL(DI.COMPLETE, 'N') = 'N'
               AND DI.QUANTITY > (ISNULL(DI.DELIVERED_QUANTITY, 0) - ISNULL(DI.RETURNED_QUANTITY, 0))
            SET @ldQty = @ldQty + ISNULL(@ldComp, 0)
        END
        UPDATE DSDBA.ITEMS
           SET ON_ORDER_FROM_CUSTOMER = @ldQty
         WHERE ITEM_ID = @as_item_id
           AND COMPANY = @as_company
    END
    ELSE
    BEGIN
        UPDATE DSDBA.ITEMS
           SET ON_ORDER_FROM_CUSTOMER = ISNULL(ON_ORDER_FROM_CUSTOMER, 0) + ISNULL(@ad_quantity, 0)
         WHERE ITEM_ID = @as_item_id
           AND COMPANY = @as_company
    END
    RETURN 0
END
GO

-- usp_UpdateOnOrderSupplier: ITEMS.ON_ORDER_TO_SUPPLIER for one item, the quantity still to
-- come in on open purchase orders (ordered less delivered). @as_recalc = 'Y' recalculates,
-- otherwise @ad_quantity is added. RETURN 0 on success, 1 when the item is unknown.
CREATE PROCEDURE dsdba.usp_UpdateOnOrderSupplier
    @as_item_id varchar(40),
    @as_document varchar(30) = '',
    @as_company varchar(10),
    @ad_quantity float = 0,
    @as_recalc varchar(1) = 'N'
AS
BEGIN
    SET NOCOUNT ON
    DECLARE @ldQty float
    IF NOT EXISTS (SELECT 'X' FROM DSDBA.ITEMS WHERE ITEM_ID = @as_item_id AND COMPANY = @as_company)
        RETURN 1
    IF ISNULL(@as_recalc, 'N') = 'Y'
    BEGIN
        SELECT @ldQty = ISNULL(SUM(DI.QUANTITY - ISNULL(DI.DELIVERED_QUANTITY, 0)), 0)
          FROM DSDBA.DOCUMENTS D
         INNER JOIN DSDBA.DOCUMENT_ITEMS DI
            ON DI.COMPANY = D.COMPANY
           AND DI.DOCUMENT_NO = D.DOCUMENT_NO
         WHERE D.COMPANY = @as_company
           AND DI.ITEM_ID = @as_item_id
           AND D.DOCUMENT_TYPE = 'PO'
           AND D.STATUS IN ('UO', 'AO', 'PD', 'PS')
           AND DI.STATUS NOT IN ('ZZ', 'D')
           AND ISNULL(DI.COMPLETE, 'N') = 'N'
           AND DI.QUANTITY > ISNULL(DI.DELIVERED_QUANTITY, 0)
        UPDATE DSDBA.ITEMS
           SET ON_ORDER_TO_SUPPLIER = @ldQty
         WHERE ITEM_ID = @as_item_id
           AND COMPANY = @as_company
    END
    ELSE
    BEGIN
        UPDATE DSDBA.ITEMS
           SET ON_ORDER_TO_SUPPLIER = ISNULL(ON_ORDER_TO_SUPPLIER, 0) + ISNULL(@ad_quantity, 0)
         WHERE ITEM_ID = @as_item_id
           AND COMPANY = @as_company
    END
    RETURN 0
END
GO

-- usp_UpdateOnOrderWorks: ITEMS.ON_ORDER_WORKS for one item, the OUTSTANDING_QTY of open works
-- orders (status A or IP). @as_recalc = 'Y' recalculates, otherwise @ad_quantity is added.
-- RETURN 0 on success, 1 when the item is unknown.
CREATE PROCEDURE dsdba.usp_UpdateOnOrderWorks
    @as_item_id varchar(40),
    @as_document varchar(30) = '',
    @as_company varchar(10),
    @ad_quantity float = 0,
    @as_recalc varchar(1) = 'N'
AS
BEGIN
    SET NOCOUNT ON
    DECLARE @ldQty float
    IF NOT EXISTS (SELECT 'X' FROM DSDBA.ITEMS WHERE ITEM_ID = @as_item_id AND COMPANY = @as_company)
        RETURN 1
    IF ISNULL(@as_recalc, 'N') = 'Y'
    BEGIN
        SELECT @ldQty = ISNULL(SUM(DI.OUTSTANDING_QTY), 0)
          FROM DSDBA.DOCUMENTS D
         INNER JOIN DSDBA.DOCUMENT_ITEMS DI
            ON DI.COMPANY = D.COMPANY
           AND DI.DOCUMENT_NO = D.DOCUMENT_NO
         WHERE D.COMPANY = @as_company
           AND DI.ITEM_ID = @as_item_id
           AND D.DOCUMENT_TYPE = 'WO'
           AND D.STATUS IN ('A', 'IP')
           AND DI.STATUS NOT IN ('ZZ', 'D')
           AND ISNULL(DI.COMPLETE, 'N') = 'N'
           AND DI.OUTSTANDING_QTY > 0
        UPDATE DSDBA.ITEMS
           SET ON_ORDER_WORKS = @ldQty
         WHERE ITEM_ID = @as_item_id
           AND COMPANY = @as_company
    END
    ELSE
    BEGIN
        UPDATE DSDBA.ITEMS
           SET ON_ORDER_WORKS = ISNULL(ON_ORDER_WORKS, 0) + ISNULL(@ad_quantity, 0)
         WHERE ITEM_ID = @as_item_id
           AND COMPANY = @as_company
    END
    RETURN 0
END
GO

-- usp_UpdateAllocToWorks: ITEMS.ALLOC_TO_WORKS for one item, the quantity allocated to works
-- orders (DSDBA.WORKS_ORDER_ALLOCS). @as_recalc = 'Y' recalculates, otherwise @ad_quantity is
-- added. RETURN 0 on success, 1 when the item is unknown.
CREATE PROCEDURE dsdba.usp_UpdateAllocToWorks
    @as_item_id varchar(40),
    @as_document varchar(30) = '',
    @as_company varchar(10),
    @ad_quantity float = 0,
    @as_recalc varchar(1) = 'N'
AS
BEGIN
    SET NOCOUNT ON
    DECLARE @ldQty float
    IF NOT EXISTS (SELECT 'X' FROM DSDBA.ITEMS WHERE ITEM_ID = @as_item_id AND COMPANY = @as_company)
        RETURN 1
    IF ISNULL(@as_recalc, 'N') = 'Y'
    BEGIN
        SELECT @ldQty = ISNULL(SUM(QUANTITY), 0)
          FROM DSDBA.WORKS_ORDER_ALLOCS
         WHERE COMPANY = @as_company
           AND ITEM_ID = @as_item_id
        UPDATE DSDBA.ITEMS
           SET ALLOC_TO_WORKS = @ldQty
         WHERE ITEM_ID = @as_item_id
           AND COMPANY = @as_company
    END
    ELSE
    BEGIN
        UPDATE DSDBA.ITEMS
           SET ALLOC_TO_WORKS = ISNULL(ALLOC_TO_WORKS, 0) + ISNULL(@ad_quantity, 0)
         WHERE ITEM_ID = @as_item_id
           AND COMPANY = @as_company
    END
    RETURN 0
END
GO

-- usp_CalcStockBalance: after a document's stock transactions are written, sets
-- STOCK_BALANCE.QUANTITY (per item and location) and, with batch tracking, BATCH_STOCK_BAL.QUANTITY
-- (per item, location and batch) to the sum of their STOCK_TRANSACTIONS, creating missing balance
-- rows, then ITEMS.TOTAL_STOCK to the item's total balance. Only the items and locations the
-- document touched are recalculated. Because the figures are recalculated rather than adjusted,
-- @ai_update_no, @as_ignore_negatives, @as_document_type and @as_reverse_transaction do not
-- change the result (a reversal is itself a set of transactions). RETURN 0.
CREATE PROCEDURE dsdba.usp_CalcStockBalance
    @as_document_no varchar(30),
    @ai_update_no int = NULL,
    @as_company varchar(10),
    @as_batch_tracking varchar(1) = 'N',
    @as_ignore_negatives varchar(1) = 'Y',
    @as_document_type varchar(10) = NULL,
    @as_reverse_transaction varchar(1) = 'N'
AS
BEGIN
    SET NOCOUNT ON
    DECLARE @ls_item varchar(40)
    DECLARE @ls_location varchar(40)
    DECLARE @ls_batch varchar(40)
    DECLARE @ld_qty float

    DECLARE c_locs CURSOR LOCAL FAST_FORWARD FOR
        SELECT DISTINCT ITEM_ID, STOCK_LOCATION
          FROM DSDBA.STOCK_TRANSACTIONS
         WHERE DOCUMENT_NO = @as_document_no
           AND COMPANY = @as_company
    OPEN c_locs
    FETCH NEXT FROM c_locs INTO @ls_item, @ls_location
    WHILE @@FETCH_STATUS = 0
    BEGIN
        SELECT @ld_qty = ISNULL(SUM(QUANTITY), 0)
          FROM DSDBA.STOCK_TRANSACTIONS
         WHERE COMPANY = @as_company
           AND ITEM_ID = @ls_item
           AND STOCK_LOCATION = @ls_location
        IF NOT EXISTS (SELECT 'X' FROM DSDBA.STOCK_BALANCE
                        WHERE COMPANY = @as_company AND ITEM_ID = @ls_item AND STOCK_LOCATION = @ls_location)
            INSERT INTO DSDBA.STOCK_BALANCE (COMPANY, ITEM_ID, STOCK_LOCATION, QUANTITY, LOCKED)
            VALUES (@as_company, @ls_item, @ls_location, @ld_qty, 'N')
        ELSE
            UPDATE DSDBA.STOCK_BALANCE
               SET QUANTITY = @ld_qty
             WHERE COMPANY = @as_company
               AND ITEM_ID = @ls_item
               AND STOCK_LOCATION = @ls_location
        FETCH NEXT FROM c_locs INTO @ls_item, @ls_location
    END
    CLOSE c_locs
    DEALLOCATE c_locs

    IF ISNULL(@as_batch_tracking, 'N') = 'Y'
    BEGIN
        DECLARE c_batches CURSOR LOCAL FAST_FORWARD FOR
            SELECT DISTINCT ITEM_ID, STOCK_LOCATION, BATCH_NO
              FROM DSDBA.STOCK_TRANSACTIONS
             WHERE DOCUMENT_NO = @as_document_no
               AND COMPANY = @as_company
               AND BATCH_NO IS NOT NULL
               AND BATCH_NO <> ''
               AND BATCH_NO <> '[none]'
        OPEN c_batches
        FETCH NEXT FROM c_batches INTO @ls_item, @ls_location, @ls_batch
        WHILE @@FETCH_STATUS = 0
        BEGIN
            SELECT @ld_qty = ISNULL(SUM(QUANTITY), 0)
              FROM DSDBA.STOCK_TRANSACTIONS
             WHERE COMPANY = @as_company
               AND ITEM_ID = @ls_item
               AND STOCK_LOCATION = @ls_location
               AND BATCH_NO = @ls_batch
            IF NOT EXISTS (SELECT 'X' FROM DSDBA.BATCH_STOCK_BAL
                            WHERE COMPANY = @as_company AND ITEM_ID = @ls_item
                              AND STOCK_LOCATION = @ls_location AND BATCH_NO = @ls_batch)
                INSERT INTO DSDBA.BATCH_STOCK_BAL (ITEM_ID, COMPANY, BATCH_NO, STOCK_LOCATION, QUANTITY, LOCKED)
                VALUES (@ls_item, @as_company, @ls_batch, @ls_location, @ld_qty, 'N')
            ELSE
                UPDATE DSDBA.BATCH_STOCK_BAL
                   SET QUANTITY = @ld_qty
                 WHERE COMPANY = @as_company
                   AND ITEM_ID = @ls_item
                   AND STOCK_LOCATION = @ls_location
                   AND BATCH_NO = @ls_batch
            FETCH NEXT FROM c_batches INTO @ls_item, @ls_location, @ls_batch
        END
        CLOSE c_batches
        DEALLOCATE c_batches
    END

    DECLARE c_items CURSOR LOCAL FAST_FORWARD FOR
        SELECT DISTINCT ITEM_ID
          FROM DSDBA.STOCK_TRANSACTIONS
         WHERE DOCUMENT_NO = @as_document_no
           AND COMPANY = @as_company
    OPEN c_items
    FETCH NEXT FROM c_items INTO @ls_item
    WHILE @@FETCH_STATUS = 0
    BEGIN
        SELECT @ld_qty = ISNULL(SUM(QUANTITY), 0)
          FROM DSDBA.STOCK_BALANCE
         WHERE COMPANY = @as_company
           AND ITEM_ID = @ls_item
        UPDATE DSDBA.ITEMS
           SET TOTAL_STOCK = @ld_qty
         WHERE COMPANY = @as_company
           AND ITEM_ID = @ls_item
        FETCH NEXT FROM c_items INTO @ls_item
    END
    CLOSE c_items
    DEALLOCATE c_items
    RETURN 0
END
GO

-- usp_AveragePrice: keeps ITEMS.AVERAGE_PRICE (weighted average cost) and ITEMS.COST_OF_SALES.
-- A receipt passes a positive @af_quantity and its value in @af_received_value: the new average
-- is (stock before x average before + received value) / (stock before + quantity), where stock
-- before is ITEMS.TOTAL_STOCK (balances are recalculated after the document), negative stock
-- counting as none. An issue passes a negative @af_quantity and no value: the average is kept and
-- the cost of sales is the average price. Both figures come back in the two OUTPUT parameters
-- (which keep the caller's values when the item is unknown). RETURN 0, or 1 for an unknown item.
CREATE PROCEDURE dsdba.usp_AveragePrice
    @as_item_id varchar(40),
    @as_company varchar(10),
    @af_quantity float,
    @af_received_value float = NULL,
    @ad_average_price float = NULL OUTPUT,
    @ad_cost_of_sales float = NULL OUTPUT
AS
BEGIN
    SET NOCOUNT ON
    DECLARE @ld_stock float
    DECLARE @ld_avg float
    DECLARE @ld_new float
    IF NOT EXISTS (SELECT 'X' FROM DSDBA.ITEMS WHERE ITEM_ID = @as_item_id AND COMPANY = @as_company)
        RETURN 1
    SELECT @ld_stock = ISNULL(TOTAL_STOCK, 0), @ld_avg = ISNULL(AVERAGE_PRICE, 0)
      FROM DSDBA.ITEMS
     WHERE ITEM_ID = @as_item_id
       AND COMPANY = @as_company
    IF @ld_stock < 0
        SET @ld_stock = 0
    SET @ld_new = @ld_avg
    IF @af_received_value IS NOT NULL AND ISNULL(@af_quantity, 0) > 0
    BEGIN
        IF (@ld_stock + @af_quantity) > 0
            SET @ld_new = ROUND(((@ld_stock * @ld_avg) + @af_received_value) / (@ld_stock + @af_quantity), 4)
    END
    UPDATE DSDBA.ITEMS
       SET AVERAGE_PRICE = @ld_new,
           COST_OF_SALES = @ld_new
     WHERE ITEM_ID = @as_item_id
       AND COMPANY = @as_company
    SET @ad_average_price = @ld_new
    SET @ad_cost_of_sales = @ld_new
    RETURN 0
END
GO

-- usp_UpdateOrder: after a goods note (@as_GRN: GR goods received, DS delivery/despatch) is
-- authorised, adds its delivered quantities to the matching lines of the parent order
-- (@as_Order). A note line matches the order line with the same ITEM_ID whose REPLICA_ITEM_SEQ
-- is the note line's PARENT_ITEM_SEQ (any line of the item when that is empty). The quantity is
-- the note line's DELIVERED_QUANTITY, or its QUANTITY when that is empty. Each order line then
-- gets OUTSTANDING_QTY and its status (B nothing delivered; PS / PD part delivered on a sales /
-- other order; DS / D delivered in full), and the order header AO (nothing delivered), PD (part)
-- or D (every live line delivered). @as_ParentType is the order's type (SO, PO, ...). RETURN 0,
-- or 1 when the order does not exist.
CREATE PROCEDURE dsdba.usp_UpdateOrder
    @as_Order varchar(30),
    @as_GRN varchar(30),
    @as_ParentType varchar(10) = NULL
AS
BEGIN
    SET NOCOUNT ON
    DECLARE @ls_company varchar(10)
    DECLARE @ls_type varchar(10)
    DECLARE @ls_item varchar(40)
    DECLARE @li_parent_seq int
    DECLARE @li_seq int
    DECLARE @ld_qty float
    DECLARE @ld_ordered float
    DECLARE @ld_delivered float
    DECLARE @li_lines int
    DECLARE @li_started int
    DECLARE @li_done int

    IF NOT EXISTS (SELECT 'X' FROM DSDBA.DOCUMENTS WHERE DOCUMENT_NO = @as_Order)
        RETURN 1
    SELECT @ls_company = COMPANY, @ls_type = DOCUMENT_TYPE
      FROM DSDBA.DOCUMENTS
     WHERE DOCUMENT_NO = @as_Order
    IF ISNULL(@as_ParentType, '') <> ''
        SET @ls_type = @as_ParentType

    DECLARE c_note CURSOR LOCAL FAST_FORWARD FOR
        SELECT ITEM_ID, PARENT_ITEM_SEQ, ISNULL(DELIVERED_QUANTITY, ISNULL(QUANTITY, 0))
          FROM DSDBA.DOCUMENT_ITEMS
         WHERE DOCUMENT_NO = @as_GRN
           AND ISNULL(STATUS, '') <> 'ZZ'
    OPEN c_note
    FETCH NEXT FROM c_note INTO @ls_item, @li_parent_seq, @ld_qty
    WHILE @@FETCH_STATUS = 0
    BEGIN
        SET @li_seq = NULL
        IF @li_parent_seq IS NOT NULL
            SELECT @li_seq = REPLICA_ITEM_SEQ
              FROM DSDBA.DOCUMENT_ITEMS
             WHERE DOCUMENT_NO = @as_Order
               AND COMPANY = @ls_company
               AND ITEM_ID = @ls_item
               AND REPLICA_ITEM_SEQ = @li_parent_seq
        IF @li_seq IS NULL
            SELECT TOP 1 @li_seq = REPLICA_ITEM_SEQ
              FROM DSDBA.DOCUMENT_ITEMS
             WHERE DOCUMENT_NO = @as_Order
               AND COMPANY = @ls_company
               AND ITEM_ID = @ls_item
               AND ISNULL(STATUS, '') <> 'ZZ'
             ORDER BY REPLICA_ITEM_SEQ
        IF @li_seq IS NOT NULL
            UPDATE DSDBA.DOCUMENT_ITEMS
               SET DELIVERED_QUANTITY = ISNULL(DELIVERED_QUANTITY, 0) + ISNULL(@ld_qty, 0)
             WHERE DOCUMENT_NO = @as_Order
               AND COMPANY = @ls_company
               AND ITEM_ID = @ls_item
               AND REPLICA_ITEM_SEQ = @li_seq
        FETCH NEXT FROM c_note INTO @ls_item, @li_parent_seq, @ld_qty
    END
    CLOSE c_note
    DEALLOCATE c_note

    UPDATE DSDBA.DOCUMENT_ITEMS
       SET OUTSTANDING_QTY = CASE WHEN ISNULL(QUANTITY, 0) - ISNULL(DELIVERED_QUANTITY, 0) > 0
                                  THEN ISNULL(QUANTITY, 0) - ISNULL(DELIVERED_QUANTITY, 0) ELSE 0 END,
           STATUS = CASE WHEN ISNULL(DELIVERED_QUANTITY, 0) <= 0 THEN 'B'
                         WHEN ISNULL(DELIVERED_QUANTITY, 0) < ISNULL(QUANTITY, 0)
                              THEN CASE WHEN @ls_type = 'SO' THEN 'PS' ELSE 'PD' END
                         ELSE CASE WHEN @ls_type = 'SO' THEN 'DS' ELSE 'D' END END
     WHERE DOCUMENT_NO = @as_Order
       AND COMPANY = @ls_company
       AND ISNULL(STATUS, '') <> 'ZZ'

    SELECT @li_lines = COUNT(*)
      FROM DSDBA.DOCUMENT_ITEMS
     WHERE DOCUMENT_NO = @as_Order AND COMPANY = @ls_company AND ISNULL(STATUS, '') <> 'ZZ'
    SELECT @li_started = COUNT(*)
      FROM DSDBA.DOCUMENT_ITEMS
     WHERE DOCUMENT_NO = @as_Order AND COMPANY = @ls_company AND ISNULL(STATUS, '') <> 'ZZ'
       AND ISNULL(DELIVERED_QUANTITY, 0) > 0
    SELECT @li_done = COUNT(*)
      FROM DSDBA.DOCUMENT_ITEMS
     WHERE DOCUMENT_NO = @as_Order AND COMPANY = @ls_company AND ISNULL(STATUS, '') <> 'ZZ'
       AND ISNULL(DELIVERED_QUANTITY, 0) >= ISNULL(QUANTITY, 0)

    IF @li_started = 0
        UPDATE DSDBA.DOCUMENTS SET STATUS = 'AO'
         WHERE DOCUMENT_NO = @as_Order AND COMPANY = @ls_company
    ELSE IF @li_done = @li_lines
        UPDATE DSDBA.DOCUMENTS SET STATUS = 'D'
         WHERE DOCUMENT_NO = @as_Order AND COMPANY = @ls_company
    ELSE
        UPDATE DSDBA.DOCUMENTS SET STATUS = 'PD'
         WHERE DOCUMENT_NO = @as_Order AND COMPANY = @ls_company
    RETURN 0
END
GO

-- usp_GetCreditBalance: credit position of a customer account.
--   @ad_CreditLimit: the account's CREDITLIMIT in the ledger (SQSDBA.M_ACCOUNT), else in
--                    DSDBA.ACCOUNTS, else 0;
--   @ad_DebtValue:   what the account owes on the ledger, the sum of UNALLOCATED on its
--                    SQSDBA.D_DETAILS rows for the company;
--   @ad_OrderValue:  the value of its open sales orders still to deliver (outstanding quantity x
--                    price, gross of VAT pro rata), leaving out the document @as_DocNumber itself
--                    (the one being checked). @ai_IncReturns = 1 counts returned goods as owed again.
-- @as_DocType is the type of that document. RETURN 0.
CREATE PROCEDURE DSDBA.usp_GetCreditBalance
    @as_Company varchar(10),
    @as_Ledger varchar(20),
    @as_Account varchar(40),
    @as_DocType varchar(10) = NULL,
    @as_DocNumber varchar(30) = NULL,
    @ai_IncReturns int = 0,
    @ad_CreditLimit float = 0 OUTPUT,
    @ad_DebtValue float = 0 OUTPUT,
    @ad_OrderValue float = 0 OUTPUT
AS
BEGIN
    SET NOCOUNT ON
    DECLARE @ld_limit float
    SET @ld_limit = NULL
    SELECT @ld_limit = CREDITLIMIT
      FROM SQSDBA.M_ACCOUNT
     WHERE LEDGER = @as_Ledger
       AND ACCOUNT = @as_Account
    IF @ld_limit IS NULL
        SELECT @ld_limit = CREDITLIMIT
          FROM DSDBA.ACCOUNTS
         WHERE COMPANY = @as_Company
           AND LEDGER = @as_Ledger
           AND ACCOUNT = @as_Account
    SET @ad_CreditLimit = ISNULL(@ld_limit, 0)

    SELECT @ad_DebtValue = ISNULL(SUM(UNALLOCATED), 0)
      FROM SQSDBA.D_DETAILS
     WHERE LEDGER = @as_Ledger
       AND ACCOUNT = @as_Account
       AND ISNULL(COMPANYCODE, @as_Company) = @as_Company

    SELECT @ad_OrderValue = ISNULL(SUM(
               (DI.QUANTITY - ISNULL(DI.DELIVERED_QUANTITY, 0)
                + CASE WHEN ISNULL(@ai_IncReturns, 0) = 1 THEN ISNULL(DI.RETURNED_QUANTITY, 0) ELSE 0 END)
               * CASE WHEN ISNULL(DI.QUANTITY, 0) = 0 THEN 0
                      ELSE (ISNULL(DI.HOME_NET_VALUE, 0) + ISNULL(DI.VAT_VALUE, 0)) / DI.QUANTITY END), 0)
      FROM DSDBA.DOCUMENTS D
     INNER JOIN DSDBA.DOCUMENT_ITEMS DI
        ON DI.COMPANY = D.COMPANY
       AND DI.DOCUMENT_NO = D.DOCUMENT_NO
     WHERE D.COMPANY = @as_Company
       AND D.LEDGER = @as_Ledger
       AND D.ACCOUNT = @as_Account
       AND D.DOCUMENT_TYPE = 'SO'
       AND D.STATUS IN ('UO', 'AO', 'PD', 'PS')
       AND D.DOCUMENT_NO <> ISNULL(@as_DocNumber, '')
       AND DI.STATUS NOT IN ('ZZ', 'D')
       AND ISNULL(DI.COMPLETE, 'N') = 'N'
       AND DI.QUANTITY > ISNULL(DI.DELIVERED_QUANTITY, 0)
    RETURN 0
END
GO

-- sp_dm_iur_schedule: the item schedule report: every live line of an open order (document not
-- cancelled, line not cancelled or complete) with quantity still outstanding and a scheduled
-- (else due, else delivery) date on or before @date, for the company, by date then item.
CREATE PROCEDURE dsdba.sp_dm_iur_schedule
    @date datetime,
    @company varchar(10)
AS
BEGIN
    SET NOCOUNT ON
    SELECT D.DOCUMENT_NO,
           D.DOCUMENT_TYPE,
           D.LEDGER,
           D.ACCOUNT,
           D.ACCOUNT_TITLE,
           DI.ITEM_ID,
           DI.DESCRIPTION,
           DI.REPLICA_ITEM_SEQ,
           ISNULL(DI.SCHED_DELY_DATE, ISNULL(DI.DUE_DATE, DI.DELIVERY_DATE)) AS SCHEDULE_DATE,
           DI.QUANTITY,
           ISNULL(DI.DELIVERED_QUANTITY, 0) AS DELIVERED_QUANTITY,
           DI.QUANTITY - ISNULL(DI.DELIVERED_QUANTITY, 0) AS OUTSTANDING_QUANTITY,
           DI.UOM_CODE,
           DI.STOCK_SUBLOCATION
      FROM DSDBA.DOCUMENTS D
     INNER JOIN DSDBA.DOCUMENT_ITEMS DI
        ON DI.COMPANY = D.COMPANY
       AND DI.DOCUMENT_NO = D.DOCUMENT_NO
     WHERE D.COMPANY = @company
       AND D.DOCUMENT_TYPE IN ('SO', 'PO', 'WO')
       AND D.STATUS NOT IN ('ZZ', 'D')
       AND DI.STATUS NOT IN ('ZZ', 'D', 'DS')
       AND ISNULL(DI.COMPLETE, 'N') = 'N'
       AND DI.QUANTITY > ISNULL(DI.DELIVERED_QUANTITY, 0)
       AND ISNULL(DI.SCHED_DELY_DATE, ISNULL(DI.DUE_DATE, DI.DELIVERY_DATE)) <= @date
     ORDER BY 9, DI.ITEM_ID, D.DOCUMENT_NO
    RETURN 0
END
GO
