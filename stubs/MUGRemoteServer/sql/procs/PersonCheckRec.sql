-- A Person record may be posted (OK 1) once it holds at least one image.
SELECT CASE WHEN n > 0 THEN 1 ELSE 0 END AS OK,
       CASE WHEN n > 0 THEN '' ELSE 'The record has no images.' END AS Message
FROM (SELECT COUNT(*) AS n FROM Objects WHERE D_ID = @D_ID AND R_ID = @R_IDStr);
