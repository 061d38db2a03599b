-- After a Person record is filled in: state 1 (filled, waiting to be taken by PersonRetByState).
UPDATE Records SET State = 1 WHERE D_ID = @D_ID AND R_ID = @R_IDStr;
