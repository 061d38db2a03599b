-- The codes of every coded field of table @D_ID, grouped by field.
SELECT f.Tag, c.Code, c.C_ID, c.Description
FROM Fields f JOIN Codes c ON c.CT_ID = f.CT_ID
WHERE f.D_ID = @D_ID AND length(f.CT_ID) > 1
ORDER BY f.F_ID, c.C_ID;
