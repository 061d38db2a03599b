-- Unselects code @C_ID in field instance @FI_ID.
DELETE FROM FieldInstanceCodes WHERE FI_ID = @FI_ID AND C_ID = @C_ID;
