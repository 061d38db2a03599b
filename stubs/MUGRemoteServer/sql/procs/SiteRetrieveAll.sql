-- Every site, in SI_ID order.
SELECT SI_ID, Code, Description, LocalGroup, GlobalGroup, LDAP FROM Sites ORDER BY SI_ID;
