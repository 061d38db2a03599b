-- Person record @R_ID unless deleted, one column per field Tag; every record when @R_ID is empty.
SELECT R_ID, Name, Sex, Marks, Photo, Scar, Tattoo FROM PersonView
WHERE (R_ID = @R_ID OR COALESCE(@R_ID, '') = '') AND Deleted = 0;
