-- Before a Person record is filled in: it goes back to state 0 (being filled).
UPDATE Records SET State = 0 WHERE D_ID = @D_ID AND R_ID = @R_IDStr;
