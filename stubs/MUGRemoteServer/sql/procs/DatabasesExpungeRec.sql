-- Removes record @R_ID of table @D_ID for good, with its data, field instances and images
-- (trigger RecordsExpunge). @ExpungeCode, when given, is not kept.
DELETE FROM Records WHERE D_ID = @D_ID AND R_ID = @R_ID;
