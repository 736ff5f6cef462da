-- The shop database's two tables that the sync pass reads, for the OLE DB stand-in's SQLite file.
-- ars_art_ecommerce is the queue of articles to publish, in numbered batches (ars_art_ecommerce_num_ars);
-- art_ecommerce holds each article's stock, joined on arsArticolo = artCodString. GUIDs are stored as text.
CREATE TABLE ars_art_ecommerce (
    ars_art_ecommerce_id GUID PRIMARY KEY,
    ars_art_ecommerce_num_ars INTEGER NOT NULL,
    arsArticolo TEXT NOT NULL,
    idArticolo TEXT,
    Descrizione TEXT
);
CREATE TABLE art_ecommerce (
    artCodString TEXT PRIMARY KEY,
    stockTradizionale DECIMAL,
    stockEcommerce1 DECIMAL,
    stockEcommerce2 DECIMAL,
    stockEcommerce3 DECIMAL,
    stockResiduo DECIMAL,
    art_physical_store_stock_id GUID
);
