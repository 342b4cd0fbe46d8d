-- MotifScore's database objects, in PostgreSQL's dialect (the engine behind the SQL Server
-- stand-in). Install Database runs this file with osql on the new database.

CREATE TABLE users (
    user_id serial PRIMARY KEY,
    user_name varchar(50) NOT NULL,
    password varchar(50) NOT NULL
);

CREATE TABLE motif_data_header (
    header_id integer PRIMARY KEY,
    description varchar(255)
);

-- ID is the sequence; its pieces (SEQUENCE 1, 2, ...) share it.
CREATE TABLE motif_data (
    header_id integer NOT NULL,
    id integer NOT NULL,
    sequence integer NOT NULL,
    flagged char(1) NOT NULL DEFAULT 'N',
    description varchar(255),
    protein_name varchar(4000),
    data varchar(7020),
    PRIMARY KEY (id, sequence)
);
CREATE INDEX motif_data_header_id ON motif_data (header_id);
GO

-- The four position score tables: a CODE letter and POSITION_1 to POSITION_30.
DO $$
DECLARE t text;
BEGIN
    FOREACH t IN ARRAY ARRAY['motif_1_score', 'post_1_score', 'motif_2_score', 'motif_3_score'] LOOP
        EXECUTE format('CREATE TABLE %I (m_header_id integer NOT NULL, user_id integer NOT NULL, code char(1) NOT NULL, %s)', t,
            (SELECT string_agg(format('position_%s double precision NOT NULL DEFAULT 0', n), ', ') FROM generate_series(1, 30) n));
    END LOOP;
    FOREACH t IN ARRAY ARRAY['gapscoring_1', 'gapscoring_2', 'gapscoring_3'] LOOP
        EXECUTE format('CREATE TABLE %I (m_header_id integer NOT NULL, user_id integer NOT NULL, gap integer NOT NULL, score double precision NOT NULL DEFAULT 0)', t);
    END LOOP;
END $$;
GO

-- The ten best combinations of each piece: M_HEADER_ID is the data set, HEADER_ID the piece's ID.
CREATE TABLE motif (
    m_header_id integer NOT NULL,
    user_id integer NOT NULL,
    header_id integer NOT NULL,
    m1_start_pos integer, motif_1 varchar(50), m1_score double precision,
    p1_start_pos integer, post_1 varchar(50), p1_score double precision,
    gap_1 integer, gap_1_score double precision,
    m2_start_pos integer, motif_2 varchar(50), m2_score double precision,
    gap_2 integer, gap_2_score double precision,
    m3_start_pos integer, motif_3 varchar(50), m3_score double precision,
    gap_3 integer, gap_3_score double precision,
    total_score double precision,
    rank integer
);
CREATE INDEX motif_m_header_id ON motif (m_header_id, user_id);
CREATE INDEX motif_header_id ON motif (header_id);

-- The pieces of a Find Motif(s) run, dealt to its worker threads.
CREATE TABLE motif_thread (
    m_header_id integer NOT NULL,
    user_id integer NOT NULL,
    thread_id integer NOT NULL,
    id integer NOT NULL,
    sequence integer NOT NULL
);
GO

-- The number of MOTIF rows of a data set.
CREATE PROCEDURE find_motif_count(header_id integer, INOUT count integer)
LANGUAGE plpgsql AS $$
#variable_conflict use_column
BEGIN
    SELECT count(*) INTO find_motif_count.count FROM motif WHERE m_header_id = find_motif_count.header_id;
END $$;
GO

-- Ranges of the data set's sequence IDs, ascending and consecutive, covering them all, each
-- holding at most 65,000 MOTIF rows so that it fits one worksheet.
CREATE FUNCTION getbreakupbyid(p_header_id integer) RETURNS TABLE (start_id integer, end_id integer)
LANGUAGE plpgsql AS $$
DECLARE
    r record;
    rows_in integer := 0;
BEGIN
    start_id := NULL;
    FOR r IN SELECT d.id, (SELECT count(*) FROM motif m WHERE m.header_id = d.id) AS n
             FROM (SELECT DISTINCT md.id FROM motif_data md WHERE md.header_id = p_header_id) d ORDER BY d.id LOOP
        IF start_id IS NOT NULL AND rows_in + r.n > 65000 THEN
            RETURN NEXT;
            start_id := NULL;
        END IF;
        IF start_id IS NULL THEN
            start_id := r.id;
            rows_in := 0;
        END IF;
        rows_in := rows_in + r.n;
        end_id := r.id;
    END LOOP;
    IF start_id IS NOT NULL THEN
        RETURN NEXT;
    END IF;
END $$;
GO

-- Clears the user's earlier results and allocation of the data set, then deals its pieces (only
-- the flagged ones where FLAGGED is 'Y') to threads 1 to MAX_THREADS in turn.
CREATE PROCEDURE allocate_motif_per_thread(header_id integer, user_id integer, flagged text, max_threads integer)
LANGUAGE plpgsql AS $$
#variable_conflict use_column
BEGIN
    DELETE FROM motif WHERE m_header_id = allocate_motif_per_thread.header_id AND user_id = allocate_motif_per_thread.user_id;
    DELETE FROM motif_thread WHERE m_header_id = allocate_motif_per_thread.header_id AND user_id = allocate_motif_per_thread.user_id;
    INSERT INTO motif_thread (m_header_id, user_id, thread_id, id, sequence)
    SELECT md.header_id, allocate_motif_per_thread.user_id,
           ((row_number() OVER (ORDER BY md.id, md.sequence) - 1) % greatest(allocate_motif_per_thread.max_threads, 1)) + 1,
           md.id, md.sequence
    FROM motif_data md
    WHERE md.header_id = allocate_motif_per_thread.header_id
      AND (coalesce(allocate_motif_per_thread.flagged, '') <> 'Y' OR md.flagged = 'Y');
END $$;
GO

-- A motif's length: the highest n whose POSITION_n is non-zero in any of its rows, else 0.
CREATE FUNCTION motif_length(p_table text, p_header_id integer, p_user_id integer) RETURNS integer
LANGUAGE plpgsql AS $$
DECLARE
    found boolean;
BEGIN
    FOR n IN REVERSE 30..1 LOOP
        EXECUTE format('SELECT EXISTS (SELECT 1 FROM %I WHERE m_header_id = $1 AND user_id = $2 AND position_%s <> 0)', p_table, n)
            INTO found USING p_header_id, p_user_id;
        IF found THEN
            RETURN n;
        END IF;
    END LOOP;
    RETURN 0;
END $$;
GO

-- Finds the ten best combinations of the chain Motif 1 [gap 1] Motif 2 [gap 2] Motif 3 [gap 3]
-- Motif 4 in each piece dealt to THREAD_ID, and commits each piece's rows when it is done.
-- The chain goes on to Motif k+1 while it has a length and gap table k has rows. Ties are
-- broken by the earlier starts.
CREATE PROCEDURE create_motif_v3(header_id integer, user_id integer, thread_id integer, flagged text)
LANGUAGE plpgsql AS $$
#variable_conflict use_column
DECLARE
    v_header integer := create_motif_v3.header_id;
    v_user integer := create_motif_v3.user_id;
    tables text[] := ARRAY['motif_1_score', 'post_1_score', 'motif_2_score', 'motif_3_score'];
    len integer[] := ARRAY[0, 0, 0, 0];
    chain integer := 0;
    has_gaps boolean;
    piece record;
BEGIN
    PERFORM set_config('work_mem', '256MB', false);
    FOR lvl IN 1..4 LOOP
        len[lvl] := motif_length(tables[lvl], v_header, v_user);
    END LOOP;
    IF len[1] > 0 THEN
        chain := 1;
        WHILE chain < 4 AND len[chain + 1] > 0 LOOP
            EXECUTE format('SELECT EXISTS (SELECT 1 FROM gapscoring_%s WHERE m_header_id = $1 AND user_id = $2)', chain)
                INTO has_gaps USING v_header, v_user;
            EXIT WHEN NOT has_gaps;
            chain := chain + 1;
        END LOOP;
    END IF;

    CREATE TEMP TABLE IF NOT EXISTS ms (k integer, code text, n integer, v double precision);
    CREATE TEMP TABLE IF NOT EXISTS gs (k integer, gap integer, score double precision);
    CREATE TEMP TABLE IF NOT EXISTS sc (k integer, p integer, score double precision);
    CREATE TEMP TABLE IF NOT EXISTS suf (head integer, rn bigint, total double precision, starts integer[], gaps integer[], gscores double precision[]);
    CREATE TEMP TABLE IF NOT EXISTS suf_next (LIKE suf);
    TRUNCATE ms, gs;
    FOR lvl IN 1..chain LOOP
        EXECUTE format('INSERT INTO ms SELECT $1, s.code, substr(j.key, 10)::integer, sum(j.value::text::double precision)
                        FROM %I s, jsonb_each(to_jsonb(s)) j
                        WHERE s.m_header_id = $2 AND s.user_id = $3 AND j.key LIKE ''position\_%%''
                          AND substr(j.key, 10)::integer <= $4
                        GROUP BY s.code, j.key', tables[lvl]) USING lvl, v_header, v_user, len[lvl];
        IF lvl < chain THEN
            EXECUTE format('INSERT INTO gs SELECT $1, gap, score FROM gapscoring_%s WHERE m_header_id = $2 AND user_id = $3', lvl)
                USING lvl, v_header, v_user;
        END IF;
    END LOOP;
    ANALYZE ms;

    FOR piece IN SELECT t.id, md.data FROM motif_thread t JOIN motif_data md ON md.id = t.id AND md.sequence = t.sequence
                 WHERE t.m_header_id = v_header AND t.user_id = v_user AND t.thread_id = create_motif_v3.thread_id
                 ORDER BY t.id, t.sequence LOOP
        CONTINUE WHEN chain = 0 OR piece.data IS NULL;
        TRUNCATE sc, suf;
        FOR lvl IN 1..chain LOOP
            INSERT INTO sc
            SELECT lvl, pp.p, coalesce(x.score, 0)
            FROM generate_series(0, length(piece.data) - len[lvl]) pp(p)
            LEFT JOIN (SELECT l.i - ms.n AS p, sum(ms.v) AS score
                       FROM generate_series(1, length(piece.data)) l(i)
                       JOIN ms ON ms.k = lvl AND ms.code = substr(piece.data, l.i, 1)
                       GROUP BY l.i - ms.n) x ON x.p = pp.p;
        END LOOP;
        ANALYZE sc;

        -- The best ten chains that start with motif k at each start, from the last motif back; RN
        -- orders a start's chains as (total descending, later starts ascending) does.
        INSERT INTO suf SELECT p, 1, score, ARRAY[p], ARRAY[]::integer[], ARRAY[]::double precision[] FROM sc WHERE k = chain;
        FOR lvl IN REVERSE chain - 1..1 LOOP
            TRUNCATE suf_next;
            INSERT INTO suf_next
            SELECT c.head, c.rn, c.total, c.head || s.starts, c.gap || s.gaps, c.gscore || s.gscores
            FROM (SELECT a.p AS head, g.gap, g.score AS gscore, s.head AS shead, s.rn AS srn,
                         a.score + g.score + s.total AS total,
                         row_number() OVER (PARTITION BY CASE WHEN lvl > 1 THEN a.p END
                                            ORDER BY a.score + g.score + s.total DESC, a.p, s.head, s.rn) AS rn
                  FROM sc a
                  JOIN gs g ON g.k = lvl
                  JOIN suf s ON s.head = a.p + len[lvl] + g.gap
                  WHERE a.k = lvl) c
            JOIN suf s ON s.head = c.shead AND s.rn = c.srn
            WHERE c.rn <= 10;
            TRUNCATE suf;
            INSERT INTO suf SELECT * FROM suf_next;
            ANALYZE suf;
        END LOOP;

        INSERT INTO motif (m_header_id, user_id, header_id,
                           m1_start_pos, motif_1, m1_score, p1_start_pos, post_1, p1_score, gap_1, gap_1_score,
                           m2_start_pos, motif_2, m2_score, gap_2, gap_2_score,
                           m3_start_pos, motif_3, m3_score, gap_3, gap_3_score, total_score, rank)
        SELECT v_header, v_user, piece.id,
               b.starts[1], substr(piece.data, b.starts[1] + 1, len[1]), (SELECT score FROM sc WHERE k = 1 AND p = b.starts[1]),
               b.starts[2], substr(piece.data, b.starts[2] + 1, len[2]), (SELECT score FROM sc WHERE k = 2 AND p = b.starts[2]),
               b.gaps[1], b.gscores[1],
               b.starts[3], substr(piece.data, b.starts[3] + 1, len[3]), (SELECT score FROM sc WHERE k = 3 AND p = b.starts[3]),
               b.gaps[2], b.gscores[2],
               b.starts[4], substr(piece.data, b.starts[4] + 1, len[4]), (SELECT score FROM sc WHERE k = 4 AND p = b.starts[4]),
               b.gaps[3], b.gscores[3],
               b.total, row_number() OVER (ORDER BY b.total DESC, b.starts)
        FROM (SELECT * FROM suf ORDER BY total DESC, starts LIMIT 10) b;
        COMMIT;
    END LOOP;
END $$;
GO
