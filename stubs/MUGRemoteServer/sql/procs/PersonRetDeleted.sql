-- Person record @R_ID if it is deleted.
SELECT R_ID, Name, Sex, Marks, Photo, Scar, Tattoo FROM PersonView WHERE R_ID = @R_ID AND Deleted = 1;
