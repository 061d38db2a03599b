-- Saves a Person record: inserts it when @R_IDStr is empty (under @ParentR_IDStr and
-- @TopR_IDStr; a record without parent is its own top), else updates it. Multi-select and image
-- fields get a field instance on first save. Gives back R_IDStr and the field instances.
DELETE FROM PersonSave;
INSERT INTO Records (D_ID, Top_R_ID, Parent_R_ID)
SELECT 2, NULLIF(@TopR_IDStr, ''), NULLIF(@ParentR_IDStr, '') WHERE COALESCE(@R_IDStr, '') = '';
INSERT INTO PersonSave (R_ID)
VALUES (CASE WHEN COALESCE(@R_IDStr, '') = '' THEN last_insert_rowid() ELSE CAST(@R_IDStr AS INTEGER) END);
UPDATE Records SET Top_R_ID = R_ID WHERE Top_R_ID IS NULL AND R_ID = (SELECT R_ID FROM PersonSave);

INSERT INTO FieldInstances (D_ID, R_ID, F_ID) SELECT 2, R_ID, 3 FROM PersonSave WHERE COALESCE(@Marks_FI_ID, '') = '';
UPDATE PersonSave SET Marks = CASE WHEN COALESCE(@Marks_FI_ID, '') = '' THEN last_insert_rowid() ELSE @Marks_FI_ID END;
INSERT INTO FieldInstances (D_ID, R_ID, F_ID) SELECT 2, R_ID, 4 FROM PersonSave WHERE COALESCE(@Photo_FI_ID, '') = '';
UPDATE PersonSave SET Photo = CASE WHEN COALESCE(@Photo_FI_ID, '') = '' THEN last_insert_rowid() ELSE @Photo_FI_ID END;
INSERT INTO FieldInstances (D_ID, R_ID, F_ID) SELECT 2, R_ID, 5 FROM PersonSave WHERE COALESCE(@Scar_FI_ID, '') = '';
UPDATE PersonSave SET Scar = CASE WHEN COALESCE(@Scar_FI_ID, '') = '' THEN last_insert_rowid() ELSE @Scar_FI_ID END;
INSERT INTO FieldInstances (D_ID, R_ID, F_ID) SELECT 2, R_ID, 6 FROM PersonSave WHERE COALESCE(@Tattoo_FI_ID, '') = '';
UPDATE PersonSave SET Tattoo = CASE WHEN COALESCE(@Tattoo_FI_ID, '') = '' THEN last_insert_rowid() ELSE @Tattoo_FI_ID END;

INSERT OR REPLACE INTO Person (R_ID, Name, Sex_C_ID, Marks_FI_ID, Photo_FI_ID, Scar_FI_ID, Tattoo_FI_ID)
SELECT R_ID, @Name, NULLIF(@Sex_C_ID, ''), Marks, Photo, Scar, Tattoo FROM PersonSave;
SELECT R_ID AS R_IDStr, Marks AS Marks_FI_ID, Photo AS Photo_FI_ID, Scar AS Scar_FI_ID, Tattoo AS Tattoo_FI_ID
FROM PersonSave;
