-- Invoice database of Listener2v (C:\Work\Db\verifactu_local.sqlite): the tables and columns
-- that dbUtils and DemoAlta read and write. Ids are TEXT GUIDs in the "D" form, dates ISO text.
CREATE TABLE registro_facturacion (
    id                       TEXT PRIMARY KEY,
    id_emisor_factura        TEXT NOT NULL,
    num_serie_factura        TEXT NOT NULL,
    fecha_expedicion         TEXT NOT NULL,
    nombre_razon_emisor      TEXT NOT NULL,
    cuota_total              REAL,
    importe_total            REAL,
    registro_anterior_id     TEXT REFERENCES registro_facturacion (id),
    id_sistema_informatico   TEXT,
    version_sistema          TEXT,
    descripcion_operacion    TEXT,
    tipo_huella              TEXT,
    huella_registro_anterior TEXT,
    tipo_factura             TEXT,
    fecha_hora_gen           TEXT,
    respuesta_id             INTEGER,
    respuesta_error          TEXT
);

CREATE TABLE desglose_factura (
    registro_id            TEXT NOT NULL REFERENCES registro_facturacion (id),
    clave_regimen          TEXT NOT NULL,
    calificacion_operacion TEXT NOT NULL,
    tipo_impositivo        REAL,
    base_imponible         REAL,
    cuota_repercutida      REAL
);

CREATE TABLE destinatario (
    registro_id    TEXT NOT NULL REFERENCES registro_facturacion (id),
    nombre_razon   TEXT NOT NULL,
    nif            TEXT,
    tipo_documento TEXT,
    codigo_pais    TEXT,
    id_otro        TEXT
);

CREATE TABLE factura_ref (
    id                TEXT PRIMARY KEY,
    num_serie_factura TEXT NOT NULL
);

CREATE TABLE registro_factura_ref (
    registro_id    TEXT NOT NULL REFERENCES registro_facturacion (id),
    factura_ref_id TEXT NOT NULL REFERENCES factura_ref (id),
    relacion       TEXT NOT NULL
);
