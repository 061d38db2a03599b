-- The actions logged on object @O_ID, oldest first.
SELECT AL_ID, LocationCode, UserName, ActionCode, O_ID, Logged FROM ActionLog WHERE O_ID = @O_ID ORDER BY AL_ID;
