-- Stand-in for the SAP Business One DI API: a small demo company, loaded after company.sql:
--   cat company.sql demo.sql | sqlite3 <folder>/<CompanyDB>.sqlite
INSERT INTO OADM VALUES ('Démo', 'EUR', ',', ' ', 2, 2, 4, 3, 2, 3, 'N', 'EUR');
INSERT INTO OUSR VALUES (1, 'manager', 'Gestionnaire', 'Y'), (2, 'vendeur', 'Vendeur', 'N');
INSERT INTO OCRN VALUES ('EUR', 'Euro'), ('USD', 'Dollar US'), ('GBP', 'Livre sterling'), ('CHF', 'Franc suisse');
INSERT INTO OPLN VALUES (1, 'Prix de revient'), (2, 'Prix de vente'), (3, 'Prix revendeurs');
INSERT INTO OWHS VALUES ('01', 'Entrepôt principal');
INSERT INTO OITB VALUES (100, 'Articles'), (101, 'Composants');
INSERT INTO ONNM VALUES ('23', 0, 1), ('17', 0, 2), ('13', 0, 3), ('22', 0, 4), ('20', 0, 5);
INSERT INTO NNM1 VALUES ('23', 1, 'Primaire', 2), ('17', 2, 'Primaire', 2), ('13', 3, 'Primaire', 2), ('22', 4, 'Primaire', 2), ('20', 5, 'Primaire', 2);

-- User fields: the item flag of the update by query, an item price field and a batch cost field
ALTER TABLE OITM ADD COLUMN "U_IXVINOR_B1APL_TOUPD" NVARCHAR(1) DEFAULT 'N';
ALTER TABLE OITM ADD COLUMN "U_PrixCalcule" NUMERIC(19,6);
ALTER TABLE OBTN ADD COLUMN "U_PrixRevient" NUMERIC(19,6);
INSERT INTO CUFD VALUES ('OITM', 0, 'IXVINOR_B1APL_TOUPD', 'Prix à mettre à jour', 'A', '', 1, 1, 'N', 'N', NULL, NULL),
                        ('OITM', 1, 'PrixCalcule', 'Prix calculé', 'B', 'P', 0, 0, NULL, 'N', NULL, NULL),
                        ('OBTN', 0, 'PrixRevient', 'Prix de revient du lot', 'B', 'P', 0, 0, NULL, 'N', NULL, NULL);
INSERT INTO UFD1 VALUES ('OITM', 0, 0, 'Y', 'Oui'), ('OITM', 0, 1, 'N', 'Non');

INSERT INTO OITM ("ItemCode", "ItemName", "ItmsGrpCod", "TreeType", "ManBtchNum", "LastPurPrc", "LastPurCur", "LstEvlPric", "U_IXVINOR_B1APL_TOUPD", "U_PrixCalcule") VALUES
 ('A001', 'Vis inox 4x20', 101, 'N', 'N', 0.05, 'EUR', 0.05, 'Y', 0.06),
 ('A002', 'Écrou inox M4', 101, 'N', 'N', 0.03, 'EUR', 0.03, 'Y', 0.04),
 ('A003', 'Plaque acier 200x300', 101, 'N', 'Y', 12.5, 'EUR', 12.8, 'N', 13.0),
 ('A004', 'Tube alu 1 m', 101, 'N', 'Y', 8.2, 'EUR', 8.0, 'Y', 8.4),
 ('A005', 'Peinture époxy 1 L', 101, 'N', 'Y', 15.0, 'USD', 14.2, 'N', 14.5),
 ('A006', 'Joint caoutchouc', 101, 'N', 'N', 0.4, 'EUR', 0.4, 'N', NULL),
 ('P100', 'Support mural', 100, 'P', 'N', NULL, NULL, 22.0, 'Y', 25.0),
 ('P200', 'Étagère modulaire', 100, 'N', 'N', NULL, NULL, 48.0, 'N', 52.0),
 ('K300', 'Kit de fixation', 100, 'S', 'N', NULL, NULL, NULL, 'Y', NULL),
 ('S400', 'Montage sur site', 100, 'N', 'N', NULL, NULL, NULL, 'N', NULL),
 ('M500', 'Manuel d''installation', 100, 'N', 'N', 1.2, 'EUR', 1.2, 'N', NULL),
 ('C600', 'Carton d''emballage', 101, 'N', 'N', 0.9, 'GBP', 1.0, 'N', 1.1);
INSERT INTO ITM1 ("ItemCode", "PriceList", "Price", "Currency")
 SELECT "ItemCode", 1, "LstEvlPric", 'EUR' FROM OITM UNION ALL
 SELECT "ItemCode", 2, ROUND(IFNULL("LstEvlPric", 10) * 1.8, 2), 'EUR' FROM OITM UNION ALL
 SELECT "ItemCode", 3, ROUND(IFNULL("LstEvlPric", 10) * 1.5, 2), 'EUR' FROM OITM;

-- Bills of materials: a production one (P100) and a sales one (K300)
INSERT INTO OITT VALUES ('P100', 'P', 1, 1, 'N'), ('K300', 'S', 1, 2, 'N');
INSERT INTO ITT1 VALUES ('P100', 0, 'A003', 1, 12.8, 'EUR', 1), ('P100', 1, 'A001', 4, 0.05, 'EUR', 1), ('P100', 2, 'A005', 0.1, 14.2, 'EUR', 1),
                        ('K300', 0, 'A001', 8, 0.09, 'EUR', 2), ('K300', 1, 'A002', 8, 0.05, 'EUR', 2), ('K300', 2, 'M500', 1, 2.16, 'EUR', 2);

-- Batches
INSERT INTO OBTN VALUES (1, 'A003', 1, 'L2024-001', 'F-88121', 'LOT1', 12.4), (2, 'A003', 2, 'L2024-002', 'F-88187', 'LOT2', NULL),
                        (3, 'A004', 1, 'L2024-010', NULL, NULL, 8.1), (4, 'A005', 1, 'L2024-020', 'EP-7781', NULL, NULL);

-- Business partners
INSERT INTO OCRD ("CardCode", "CardName", "CardType", "ListNum") VALUES ('C001', 'Dupont SARL', 'C', 2), ('C002', 'Martin & Fils', 'C', 3), ('F001', 'Aciers du Nord', 'S', 1);
INSERT INTO CRD1 ("CardCode", "LineNum", "Address", "AdresType", "Street", "City", "ZipCode", "Country") VALUES ('C001', 0, 'Siège', 'B', '12 rue des Lilas', 'Lyon', '69003', 'FR'), ('C001', 1, 'Siège', 'S', '12 rue des Lilas', 'Lyon', '69003', 'FR');

-- Documents: a sales quotation, an order and an invoice; a purchase order and a goods receipt
INSERT INTO OQUT ("DocEntry", "DocNum", "CardCode", "CardName", "DocDate", "DocDueDate", "TaxDate", "Series", "DocCur", "DocTotal") VALUES (1, 1, 'C001', 'Dupont SARL', '2024-03-04', '2024-04-04', '2024-03-04', 1, 'EUR', 95.0);
INSERT INTO QUT1 ("DocEntry", "LineNum", "VisOrder", "ItemCode", "Dscription", "Quantity", "Price", "PriceBefDi", "LineTotal", "Currency", "WhsCode") VALUES (1, 0, 0, 'P200', 'Étagère modulaire', 1, 86.4, 86.4, 86.4, 'EUR', '01'), (1, 1, 1, 'A006', 'Joint caoutchouc', 12, 0.72, 0.72, 8.64, 'EUR', '01');
INSERT INTO ORDR ("DocEntry", "DocNum", "CardCode", "CardName", "DocDate", "DocDueDate", "TaxDate", "Series", "DocCur", "DocTotal") VALUES (1, 1, 'C002', 'Martin & Fils', '2024-03-11', '2024-03-25', '2024-03-11', 2, 'EUR', 120.0);
INSERT INTO RDR1 ("DocEntry", "LineNum", "VisOrder", "ItemCode", "Dscription", "Quantity", "Price", "PriceBefDi", "LineTotal", "Currency", "WhsCode", "TreeType") VALUES (1, 0, 0, 'P100', 'Support mural', 2, 33.0, 33.0, 66.0, 'EUR', '01', 'N'), (1, 1, 1, 'A003', 'Plaque acier 200x300', 3, 19.2, 19.2, 57.6, 'EUR', '01', 'N');
INSERT INTO IBT1 VALUES ('17', 1, 1, 'A003', 'L2024-001', 2), ('17', 1, 1, 'A003', 'L2024-002', 1);
INSERT INTO OINV ("DocEntry", "DocNum", "CardCode", "CardName", "DocDate", "DocDueDate", "TaxDate", "Series", "DocCur", "DocTotal") VALUES (1, 1, 'C001', 'Dupont SARL', '2024-03-15', '2024-04-15', '2024-03-15', 3, 'EUR', 43.2);
INSERT INTO INV1 ("DocEntry", "LineNum", "VisOrder", "ItemCode", "Dscription", "Quantity", "Price", "PriceBefDi", "LineTotal", "Currency", "WhsCode", "TreeType") VALUES (1, 0, 0, 'K300', 'Kit de fixation', 2, 21.6, 21.6, 43.2, 'EUR', '01', 'S');
INSERT INTO OPOR ("DocEntry", "DocNum", "CardCode", "CardName", "DocDate", "DocDueDate", "TaxDate", "Series", "DocCur", "DocTotal") VALUES (1, 1, 'F001', 'Aciers du Nord', '2024-02-20', '2024-03-01', '2024-02-20', 4, 'EUR', 132.0);
INSERT INTO POR1 ("DocEntry", "LineNum", "VisOrder", "ItemCode", "Dscription", "Quantity", "Price", "PriceBefDi", "LineTotal", "Currency", "WhsCode") VALUES (1, 0, 0, 'A003', 'Plaque acier 200x300', 8, 12.5, 12.5, 100.0, 'EUR', '01'), (1, 1, 1, 'A004', 'Tube alu 1 m', 4, 8.0, 8.0, 32.0, 'EUR', '01');
INSERT INTO OPDN ("DocEntry", "DocNum", "CardCode", "CardName", "DocDate", "DocDueDate", "TaxDate", "Series", "DocCur", "DocTotal") VALUES (1, 1, 'F001', 'Aciers du Nord', '2024-03-01', '2024-03-01', '2024-03-01', 5, 'EUR', 132.0);
INSERT INTO PDN1 ("DocEntry", "LineNum", "VisOrder", "ItemCode", "Dscription", "Quantity", "Price", "PriceBefDi", "LineTotal", "Currency", "WhsCode") VALUES (1, 0, 0, 'A003', 'Plaque acier 200x300', 8, 12.5, 12.5, 100.0, 'EUR', '01'), (1, 1, 1, 'A004', 'Tube alu 1 m', 4, 8.0, 8.0, 32.0, 'EUR', '01');
INSERT INTO IBT1 VALUES ('20', 1, 0, 'A003', 'L2024-001', 5), ('20', 1, 0, 'A003', 'L2024-002', 3), ('20', 1, 1, 'A004', 'L2024-010', 4);
