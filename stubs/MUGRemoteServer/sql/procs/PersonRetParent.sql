-- The Person records under @Parent_R_ID that are not deleted, in R_ID order.
SELECT R_ID, Name, Sex, Marks, Photo, Scar, Tattoo FROM PersonView
WHERE Parent_R_ID = @Parent_R_ID AND Deleted = 0 ORDER BY R_ID;
