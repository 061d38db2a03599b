-- The definition of table @D_ID: its name (prefix of its own procedures) and hook procedures.
SELECT D_ID, TableName, PreFillProc, PostFillProc, CheckRecProc, ImportLabel, ExportLabel
FROM Databases WHERE D_ID = @D_ID;
