-- ReturnValue 0 when a group of @UserName may take @SecurityActionCode on table @D_ID, else 1.
SELECT CASE WHEN EXISTS (
    SELECT 1 FROM UserGroups ug JOIN GroupActions ga ON ga.GroupCode = ug.GroupCode
    WHERE ug.UserName = @UserName AND ga.SecurityActionCode = @SecurityActionCode AND ga.D_ID = @D_ID
) THEN 0 ELSE 1 END AS ReturnValue;
