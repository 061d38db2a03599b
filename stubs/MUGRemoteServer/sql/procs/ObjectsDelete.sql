-- Removes image @O_ID.
DELETE FROM Objects WHERE O_ID = @O_ID;
