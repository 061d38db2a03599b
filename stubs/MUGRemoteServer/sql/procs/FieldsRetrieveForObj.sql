-- The image fields of table @D_ID, disabled ones included, in F_ID order.
SELECT F_ID, Prompt, ObjectCategoryCode, ObjectCategory_F_ID, Tag, D_ID, ColumnName, Disabled
FROM Fields WHERE D_ID = @D_ID AND FieldTypeCode = 'Image' ORDER BY F_ID;
