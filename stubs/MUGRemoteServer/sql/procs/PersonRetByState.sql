-- Takes the first Person record in state @CurrentState and moves it to the next state; gives
-- back NewState and its R_ID (none when no record is in that state).
DELETE FROM PersonSave;
INSERT INTO PersonSave (R_ID)
SELECT R_ID FROM Records WHERE D_ID = 2 AND Deleted = 0 AND State = @CurrentState ORDER BY R_ID LIMIT 1;
UPDATE Records SET State = State + 1 WHERE R_ID IN (SELECT R_ID FROM PersonSave);
SELECT r.State AS NewState, r.R_ID AS R_ID FROM Records r JOIN PersonSave s ON s.R_ID = r.R_ID;
