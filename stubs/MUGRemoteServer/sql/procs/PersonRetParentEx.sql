-- Every Person record under @Parent_R_ID, deleted ones included, with place and state.
SELECT * FROM PersonView WHERE Parent_R_ID = @Parent_R_ID ORDER BY R_ID;
