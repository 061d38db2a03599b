-- Clears the verified mark of record @R_ID of table @D_ID.
UPDATE Records SET Verified = 0 WHERE D_ID = @D_ID AND R_ID = @R_ID;
