-- Every field of table @D_ID, disabled ones included, in F_ID order.
SELECT F_ID, Tag, ColumnName, CT_ID, Relational_D_ID, InsUpdProcPosition, Disabled, FieldTypeCode,
       Prompt, MaxLen, Required
FROM Fields WHERE D_ID = @D_ID ORDER BY F_ID;
