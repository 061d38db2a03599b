-- Selects code @C_ID in field instance @FI_ID of record @R_ID; gives back its FIC_ID.
INSERT INTO FieldInstanceCodes (FI_ID, C_ID, D_ID, R_ID, F_ID) VALUES (@FI_ID, @C_ID, @D_ID, @R_ID, @F_ID);
SELECT last_insert_rowid() AS FIC_ID;
