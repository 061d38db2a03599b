-- Marks every record of table @D_ID under @Parent_R_ID deleted (@Deleted 1) or not (0).
UPDATE Records SET Deleted = @Deleted WHERE D_ID = @D_ID AND Parent_R_ID = @Parent_R_ID;
