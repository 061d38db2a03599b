-- The codes selected in multi-select field instance @FI_ID.
SELECT fic.FIC_ID, fic.C_ID, c.Code
FROM FieldInstanceCodes fic JOIN Codes c ON c.C_ID = fic.C_ID
WHERE fic.FI_ID = @FI_ID ORDER BY fic.FIC_ID;
