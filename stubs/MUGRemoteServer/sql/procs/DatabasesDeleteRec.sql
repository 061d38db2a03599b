-- Marks record @R_ID of table @D_ID deleted (@Deleted 1) or not (0).
UPDATE Records SET Deleted = @Deleted WHERE D_ID = @D_ID AND R_ID = @R_ID;
