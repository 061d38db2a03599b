-- The state of record @R_ID of table @D_ID (one row, one column).
SELECT State FROM Records WHERE D_ID = @D_ID AND R_ID = @R_ID;
