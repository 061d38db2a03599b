-- The images of record @R_ID of table @D_ID (and those saved for its child tables under it), with
-- the prompt and object category of their field, in O_ID order; fingerprints are left out.
SELECT o.O_ID, o.O_ID AS Id, '' AS Identifier, f.Prompt AS Description, '' AS Narrative,
       'Image' AS ObjectTypeCode, '' AS ObjectStatusCode, '' AS ImportTypeCode, '' AS ImportMethodCode,
       CASE WHEN o.Compressed <> 0 THEN 'Compressed' ELSE '' END AS CompressionCode,
       o.ImageType AS ObjectFormatCode, 0 AS DisplayRotation, '' AS Latittude, '' AS Longitude,
       o.D_ID, o.F_ID, f.ObjectCategory_F_ID, f.ObjectCategoryCode, c.C_ID AS ObjectCategoryCode_ID,
       c.Description AS ObjectCategoryDesc, f.Prompt, o.R_ID
FROM Objects o
LEFT JOIN Fields f ON f.F_ID = o.F_ID
LEFT JOIN Codes c ON c.CT_ID = '12' AND c.Code = f.ObjectCategoryCode
WHERE COALESCE(o.Finger, '') = ''
  AND ((o.D_ID = @D_ID AND o.R_ID = @R_ID) OR (o.Parent_D_ID = @D_ID AND o.Parent_R_ID = @R_ID))
ORDER BY o.O_ID;
