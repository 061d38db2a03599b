-- ReturnValue 0 when @UserName's password is @Password and the user may log on at site
-- @LocationCode, else 1.
SELECT CASE WHEN EXISTS (
    SELECT 1 FROM Users u
    JOIN UserSites us ON us.U_ID = u.U_ID
    JOIN Sites s ON s.SI_ID = us.SI_ID
    WHERE s.Code = @LocationCode AND u.UserName = @UserName AND u.Password = @Password
) THEN 0 ELSE 1 END AS ReturnValue;
