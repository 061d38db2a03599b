-- Person record @R_ID unless deleted, with its place and state.
SELECT * FROM PersonView WHERE R_ID = @R_ID AND Deleted = 0;
