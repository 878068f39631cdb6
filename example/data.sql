-- A small menu over two levels for the example program.
INSERT INTO S901_TreeMenue (S901_Master, S901_lfnr, S901_Slave, S901_TextId, S901_Rufname, S901_Icon, S901_Typ, S901_BenRecht) VALUES
 ('00000', 1, 'STAMM', 'M_STAMM', 'ST', 'folder', 'MENU', 0),
 ('00000', 2, 'BELEG', 'M_BELEG', NULL, 'folder', 'MENU', 0),
 ('00000', 3, 'EXTRA', 'M_EXTRA', NULL, 'folder', 'MENU', 0),
 ('STAMM', 1, 'KUNDE', 'P_KUNDE', 'KD', 'program', 'PROGRAM', 0),
 ('STAMM', 2, 'ARTIKEL', 'P_ARTIKEL', NULL, 'program', 'PROGRAM', 0),
 ('STAMM', 3, 'LIEF', 'P_LIEF', NULL, 'program', 'PROGRAM', 0),
 ('BELEG', 1, 'RECHNUNG', 'P_RECHNUNG', 'RE', 'program', 'PROGRAM', 0),
 ('BELEG', 2, 'ANGEBOT', 'P_ANGEBOT', NULL, 'program', 'PROGRAM', 0),
 ('EXTRA', 1, 'LEER', 'M_LEER', NULL, 'folder', 'MENU', 0);

INSERT INTO S903_Text (S903_Lang, S903_Section, S903_TextId, S903_Text) VALUES
 ('DE', 'MENUE', 'M_STAMM', 'Stammdaten'),
 ('DE', 'MENUE', 'M_BELEG', 'Belege'),
 ('DE', 'MENUE', 'M_EXTRA', 'Extras'),
 ('DE', 'MENUE', 'M_LEER', 'Leer'),
 ('DE', 'MENUE', 'P_KUNDE', 'Kunden'),
 ('DE', 'MENUE', 'P_ARTIKEL', 'Artikel'),
 ('DE', 'MENUE', 'P_LIEF', 'Lieferanten'),
 ('DE', 'MENUE', 'P_RECHNUNG', 'Rechnungen'),
 ('DE', 'MENUE', 'P_ANGEBOT', 'Angebote');

-- Program ids are shown to users whose BenRecht is 950.
INSERT INTO T900_GlobalPar (T900_Name, T900_Value, T900_Par01) VALUES ('ShowProgId', '1', '950');

-- Group KASSE may not use the suppliers (P_LIEF).
INSERT INTO S902_BenGrp (S902_BenGruppe, S902_TextId, S902_Recht) VALUES
 ('KASSE', 'P_KUNDE', 1), ('KASSE', 'P_ARTIKEL', 1), ('KASSE', 'P_LIEF', -1),
 ('KASSE', 'P_RECHNUNG', 1), ('KASSE', 'P_ANGEBOT', 1);
