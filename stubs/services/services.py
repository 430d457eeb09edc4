#!/usr/bin/env python3
"""Stand-in for the online services MetaX uses, which can't be reached here: TheTVDB v4 (/v4/),
TMDB v3 (/3/, images /t/p/), the iTunes Store search (/search), TVMaze (/tvmaze/), ChapterDB
(/browse) and the update site (/downloads/). Only the endpoints and fields MetaX reads; every answer
is computed from the request (query words, year, id, page, language) over catalog.json. Images are
one blank placeholder. Binds 127.0.0.1.   Usage: services.py [port=8765] [catalog.json]"""
import hashlib, json, os, re, sys
from http.server import BaseHTTPRequestHandler, ThreadingHTTPServer
from urllib.parse import parse_qs, urlsplit
from xml.sax.saxutils import escape, quoteattr

HERE = os.path.dirname(os.path.abspath(__file__))
CAT = json.load(open(sys.argv[2] if len(sys.argv) > 2 else os.path.join(HERE, "catalog.json"), encoding="utf-8"))
BLANK = open(os.path.join(HERE, "blank.jpg"), "rb").read()
L3 = {"en": "eng", "de": "deu", "fr": "fra", "es": "spa", "it": "ita", "nl": "nld", "sv": "swe", "ja": "jpn"}
C3 = {"us": "usa", "gb": "gbr", "de": "deu", "fr": "fra", "ca": "can", "au": "aus"}
TVDB_PAGE = 4
TOKENS = set()
MOVIES = {m["id"]: m for m in CAT["movies"]}
SERIES = {s["id"]: s for s in CAT["series"]}
GENRES = {g: i + 1 for i, g in enumerate(sorted({g for x in CAT["movies"] + CAT["series"] for g in x["genres"]}))}


def words(s):
    return set(re.findall(r"\w+", (s or "").lower()))


def found(query, *texts):
    q = words(query)
    return bool(q) and any(q <= words(t) for t in texts)


def title(x):
    return x.get("title") or x.get("name")


def tr(x, lang, field):
    return x.get("translations", {}).get(lang, {}).get(field) or x[field]


def langs(x):
    return ["en"] + list(x.get("translations", {}))


def names(x):
    return [tr(x, l, "title" if "title" in x else "name") for l in langs(x)]


def episodes(s, dvd=False):
    key = (lambda e: tuple(e.get("dvd") or (e["season"], e["number"]))) if dvd else (lambda e: (e["season"], e["number"]))
    return sorted(((key(e), e) for e in s["episodes"]), key=lambda p: p[0])


class Handler(BaseHTTPRequestHandler):
    def send(self, body, status=200, ctype="application/json"):
        if not isinstance(body, bytes):
            body = (body if isinstance(body, str) else json.dumps(body)).encode("utf-8")
        self.send_response(status)
        self.send_header("Content-Type", ctype)
        self.send_header("Content-Length", str(len(body)))
        self.end_headers()
        self.wfile.write(body)

    def img(self, name):
        return "http://%s/img/%s.jpg" % (self.headers.get("Host", "127.0.0.1"), name)

    def do_POST(self):
        body = self.rfile.read(int(self.headers.get("Content-Length") or 0))
        if urlsplit(self.path).path != "/v4/login":
            return self.send({"status": "failure"}, 404)
        key = (json.loads(body or b"{}").get("apikey") or "").encode()
        token = "tok" + hashlib.sha1(key).hexdigest()[:24]
        TOKENS.add(token)
        self.send({"status": "success", "data": {"token": token}})

    def do_GET(self):
        u = urlsplit(self.path)
        p, q = re.sub("/+", "/", u.path), {k: v[0] for k, v in parse_qs(u.query, keep_blank_values=True).items()}
        q["embed"] = parse_qs(u.query).get("embed[]", []) + parse_qs(u.query).get("embed", [])
        for prefix, fn in (("/v4/", self.tvdb), ("/3/", self.tmdb), ("/tvmaze/", self.tvmaze)):
            if p.startswith(prefix):
                try:
                    answer = fn(p[len(prefix):].strip("/").split("/"), q)
                except (IndexError, ValueError, KeyError):
                    answer = {"status": "failure", "message": "not found"}, 404
                return self.send(*answer) if isinstance(answer, tuple) else self.send(answer)
        if p == "/search":
            return self.send(self.itunes(q))
        if p == "/browse":
            return self.chapterdb(q.get("Criteria.Title", ""))
        if p.startswith("/img/") or p.startswith("/t/p/"):
            return self.send(BLANK, ctype="image/jpeg")
        if p == "/downloads/MetaXVersionV3":
            return self.send(CAT["update"])
        if p == "/downloads/MetaXSetup.msi":
            return self.send(("MetaX %s setup (stand-in)\n" % CAT["update"]["Version"]).encode(), ctype="application/octet-stream")
        self.send({"error": "not found"}, 404)

    # TheTVDB v4: bearer token from /login; names and overviews in the Accept-language.
    def tvdb(self, a, q):
        if self.headers.get("Authorization", "")[7:] not in TOKENS:
            return {"status": "failure", "message": "Unauthorized"}, 401
        lang = (self.headers.get("Accept-language") or "en")[:2]
        ok = lambda data, **more: dict({"status": "success", "data": data}, **more)
        trans = lambda x: {"nameTranslations": [{"name": n, "language": L3.get(l, l), "isPrimary": l == "en"} for l, n in zip(langs(x), names(x))],
                           "overviewTranslations": [{"overview": tr(x, l, "overview"), "language": L3.get(l, l), "isPrimary": l == "en"} for l in langs(x)]}
        if a[0] == "search":
            kind, out = q.get("type", "series"), []
            for x in (CAT["movies"] if kind == "movie" else CAT["series"]):
                date = x.get("date") or x["premiered"]
                if not found(q.get("query"), *names(x)) or q.get("year") not in (None, "", date[:4]):
                    continue
                r = {"name": title(x), "first_air_time": date, "year": date[:4], "image_url": self.img("%s-%d" % (kind, x["id"])),
                     "overviews": {L3.get(l, l): tr(x, l, "overview") for l in langs(x)}, "translations": {L3.get(l, l): n for l, n in zip(langs(x), names(x))}}
                if kind == "movie":
                    r.update(genres=x["genres"], director=x["director"], studios=[x["studio"]], overview=tr(x, lang, "overview"),
                             remote_ids=[{"id": x["imdb"], "sourceName": "IMDB"}])
                r["tvdb_id"] = str(x["id"])
                out.append(r)
            return ok(out)
        if a[0] == "movies" and int(a[1]) in MOVIES:
            m = MOVIES[int(a[1])]
            people = [{"peopleType": "Actor", "personName": n, "name": c} for n, c in m["cast"]] + [{"peopleType": "Director", "personName": m["director"]}] + \
                     [{"peopleType": "Writer", "personName": n} for n in m["writers"]] + [{"peopleType": "Producer", "personName": n} for n in m["producers"]]
            return ok({"id": m["id"], "name": m["title"], "image": self.img("movie-%d" % m["id"]), "runtime": m["runtime"], "translations": trans(m),
                       "artworks": [{"image": self.img("movie-%d" % m["id"]), "type": 14, "language": "eng"}],
                       "contentRatings": [{"name": r, "country": C3.get(c, c)} for c, r in m["ratings"].items()], "characters": people})
        if a[0] == "series" and int(a[1]) in SERIES:
            s, sid = SERIES[int(a[1])], int(a[1])
            head = {"id": sid, "name": tr(s, lang, "name"), "image": self.img("series-%d" % sid), "firstAired": s["premiered"], "overview": tr(s, lang, "overview")}
            if a[2] == "episodes":
                eps = [{"id": e["id"], "name": tr(e, lang, "name"), "aired": e["aired"], "seasonNumber": k[0], "number": k[1],
                        "image": self.img("episode-%d" % e["id"]), "overview": tr(e, lang, "overview")} for k, e in episodes(s, a[3] == "dvd")]
                page = int(q.get("page") or 0)
                link = lambda n: "http://%s/v4/series/%d/episodes/%s?page=%d" % (self.headers.get("Host"), sid, a[3], n)
                more = (page + 1) * TVDB_PAGE < len(eps)
                return ok({"series": head, "episodes": eps[page * TVDB_PAGE:(page + 1) * TVDB_PAGE]}, links={"next": link(page + 1) if more else None})
            seasons = sorted({e["season"] for e in s["episodes"]})
            people = [{"name": c, "peopleType": "Actor", "personName": n} for n, c in s["cast"]] + \
                     [{"name": "", "peopleType": "Executive Producer", "personName": n} for n in s["producers"]] + [{"name": "", "peopleType": "Creator", "personName": n} for n in s["creators"]]
            head.update(originalNetwork={"name": s["network"]}, genres=[{"id": GENRES[g], "name": g} for g in s["genres"]],
                        contentRatings=[{"name": r, "country": C3.get(c, c)} for c, r in s["ratings"].items()],
                        artworks=[{"image": self.img("series-%d" % sid), "type": 2, "language": "eng"}] + [{"image": self.img("season-%d-%d" % (sid, n)), "type": 7, "language": "eng"} for n in seasons],
                        seasons=[{"id": sid * 1000 + n, "number": n, "image": self.img("season-%d-%d" % (sid, n)), "imageType": 7} for n in seasons],
                        characters=people, translations=trans(s))
            return ok(head)
        if a[0] == "episodes":
            for s in CAT["series"]:
                for e in s["episodes"]:
                    if e["id"] == int(a[1]):
                        people = [{"name": c, "peopleType": "Guest Star", "personName": n} for n, c in e["guests"]] + \
                                 [{"name": "", "peopleType": "Director", "personName": e["director"]}, {"name": "", "peopleType": "Writer", "personName": e["writer"]}]
                        return ok({"id": e["id"], "name": tr(e, lang, "name"), "aired": e["aired"], "seasonNumber": e["season"], "number": e["number"],
                                   "image": self.img("episode-%d" % e["id"]), "overview": tr(e, lang, "overview"), "characters": people, "translations": trans(e)})
        return {"status": "failure", "message": "NotFoundException"}, 404

    # TMDB v3: api_key required; language= picks the translation; paging of searches.
    def tmdb(self, a, q):
        if "api_key" not in q:
            return {"status_code": 7, "status_message": "Invalid API key"}, 401
        lang = (q.get("language") or "en")[:2]
        if a[0] == "configuration":
            base = "http://%s/t/p/" % self.headers.get("Host")
            return {"images": {"base_url": base}}
        if a[0] == "search":
            movie, year = a[1] == "movie", q.get("year") if a[1] == "movie" else q.get("first_air_date_year")
            hits = [x for x in (CAT["movies"] if movie else CAT["series"]) if found(q.get("query"), *names(x)) and year in (None, "", (x.get("date") or x.get("premiered"))[:4])]
            res = [{"genre_ids": [GENRES[g] for g in x["genres"]], "id": x["id"], "overview": tr(x, lang, "overview"),
                    "poster_path": "/%s-%d.jpg" % ("movie" if movie else "tv", x["id"]), "vote_average": x["vote"],
                    **({"title": tr(x, lang, "title"), "release_date": x["date"]} if movie else
                       {"name": tr(x, lang, "name"), "first_air_date": x["premiered"], "origin_country": ["US"]})}
                   for x in hits]
            return {"results": res}
        if a[0] == "tv" and a[1] == "episode_group":
            s = SERIES.get(int(a[2][3:])) if a[2][3:].isdigit() else None
            if not s:
                return {"status_code": 34}, 404
            groups = {}
            for (ds, dn), e in episodes(s, True):
                groups.setdefault(ds, []).append({"id": e["id"], "name": tr(e, lang, "name"), "order": dn - 1, "season_number": e["season"], "episode_number": e["number"]})
            return {"id": a[2], "name": "DVD", "type": 3, "groups": [{"name": "DVD %d" % n, "order": n, "episodes": g} for n, g in sorted(groups.items())]}
        x = (MOVIES if a[0] == "movie" else SERIES).get(int(a[1]) if a[1].isdigit() else 0)
        if not x:
            return {"status_code": 34, "status_message": "The resource you requested could not be found."}, 404
        rest, kind = a[2:], ("movie" if a[0] == "movie" else "tv")
        posters = lambda: [{"iso_639_1": "en", "file_path": "/%s-%d.jpg" % (kind, x["id"])}]
        if rest == ["images"]:
            return {"id": x["id"], "posters": posters(), "backdrops": [], "logos": []}
        if rest == ["release_dates"]:
            return {"id": x["id"], "results": [{"iso_3166_1": c.upper(), "release_dates": [{"certification": r, "release_date": x["date"] + "T00:00:00.000Z", "type": 3}]} for c, r in x["ratings"].items()]}
        if rest == ["content_ratings"]:
            return {"results": [{"iso_3166_1": c.upper(), "rating": r} for c, r in x["ratings"].items()], "id": x["id"]}
        if rest == ["external_ids"]:
            return {"id": x["id"], "imdb_id": x["imdb"], "tvdb_id": x["id"]}
        if rest == ["episode_groups"]:
            dvd = any(e.get("dvd") for e in x["episodes"])
            return {"results": [{"id": "dvd%d" % x["id"], "name": "DVD", "type": 3}] if dvd else [], "id": x["id"]}
        if not rest:
            return {"id": x["id"], "name": tr(x, lang, "name"), "overview": tr(x, lang, "overview"), "first_air_date": x["premiered"], "vote_average": x["vote"],
                    "created_by": [{"id": i, "name": n} for i, n in enumerate(x["creators"])], "genres": [{"id": GENRES[g], "name": g} for g in x["genres"]],
                    "networks": [{"id": 1, "name": x["network"]}], "poster_path": "/tv-%d.jpg" % x["id"]}
        eps = [e for e in x["episodes"] if str(e["season"]) == rest[1]]
        if rest[0] != "season" or not eps:
            return {"status_code": 34}, 404
        def ep(e):
            return {"air_date": e["aired"], "episode_number": e["number"], "id": e["id"], "name": tr(e, lang, "name"), "overview": tr(e, lang, "overview"),
                    "season_number": e["season"], "still_path": "/episode-%d.jpg" % e["id"],
                    "crew": [{"job": "Director", "name": e["director"]}, {"job": "Writer", "name": e["writer"]}],
                    "guest_stars": [{"character": c, "name": n, "profile_path": "/person.jpg"} for n, c in e["guests"]]}
        if len(rest) > 3:
            e = [e for e in eps if str(e["number"]) == rest[3]]
            return ep(e[0]) if e else ({"status_code": 34}, 404)
        out = {"air_date": eps[0]["aired"], "episodes": [ep(e) for e in eps], "name": "Season " + rest[1], "id": x["id"] * 1000 + eps[0]["season"],
               "poster_path": "/season-%d-%s.jpg" % (x["id"], rest[1]), "season_number": eps[0]["season"]}
        extra = [w.strip() for w in q.get("append_to_response", "").split(",")]
        if "credits" in extra:
            out["credits"] = {"cast": [{"name": n, "character": c, "profile_path": "/person.jpg"} for n, c in x["cast"]],
                              "crew": [{"job": "Producer", "name": n} for n in x["producers"]]}
        if "images" in extra:
            out["images"] = {"posters": [{"iso_639_1": "en", "file_path": out["poster_path"]}]}
        return out

    # iTunes Store search: media=movie, or media=tvShow with entity tvSeason / tvEpisode.
    def itunes(self, q):
        media, entity, term = q.get("media"), q.get("entity"), q.get("term", "")
        country, lang, res = q.get("country", "us").lower(), q.get("lang", "en")[:2], []
        if media == "movie":
            for m in CAT["movies"]:
                if found(term, *names(m)):
                    res.append({"trackId": m["id"], "artistName": m["director"], "trackName": tr(m, lang, "title"),
                                "primaryGenreName": m["genres"][0], "contentAdvisoryRating": m["ratings"].get(country, ""), "releaseDate": m["date"] + "T07:00:00Z",
                                "shortDescription": tr(m, lang, "overview")[:60], "longDescription": tr(m, lang, "overview"), "artworkUrl100": self.img("movie-%d/100x100bb" % m["id"])})
        elif media == "tvShow":
            for s in CAT["series"]:
                show, common = tr(s, lang, "name"), {"primaryGenreName": s["genres"][0], "contentAdvisoryRating": s["ratings"].get(country, "")}
                for n in sorted({e["season"] for e in s["episodes"]}):
                    coll, art = "%s, Season %d" % (show, n), self.img("season-%d-%d/100x100bb" % (s["id"], n))
                    if entity == "tvSeason" and found(term, coll, "%s, Season %d" % (s["name"], n)):
                        res.append(dict(common, artistName=show, collectionName=coll,
                                        copyright="%s %s" % (s["premiered"][:4], s["network"]), releaseDate=s["premiered"] + "T07:00:00Z", longDescription=tr(s, lang, "overview"), artworkUrl100=art))
                    for e in s["episodes"]:
                        if entity == "tvEpisode" and e["season"] == n and found(term, coll + " " + tr(e, lang, "name"), "%s Season %d %s" % (s["name"], n, e["name"])):
                            res.append(dict(common, artistName=show, collectionName=coll, trackId=e["id"], trackName=tr(e, lang, "name"),
                                            trackNumber=e["number"], releaseDate=e["aired"] + "T07:00:00Z", shortDescription=tr(e, lang, "overview")[:60],
                                            longDescription=tr(e, lang, "overview"), artworkUrl100=art))
        res = res[:int(q.get("limit") or 50)]
        return {"results": res}

    # TVMaze: show search, show with embedded seasons/episodes/cast/crew, DVD alternate lists.
    def tvmaze(self, a, q):
        show = lambda s: {"id": s["id"], "name": s["name"], "genres": s["genres"], "premiered": s["premiered"], "network": {"name": s["network"]}, "webChannel": None,
                          "image": {"original": self.img("series-%d" % s["id"])}, "summary": "<p>%s</p>" % escape(s["overview"])}
        ep = lambda e: {"id": e["id"], "name": e["name"], "season": e["season"], "number": e["number"], "airdate": e["aired"], "image": {"original": self.img("episode-%d" % e["id"])},
                        "summary": "<p>%s</p>" % escape(e["overview"])}
        if a[:2] == ["search", "shows"]:
            return [{"show": show(s)} for s in CAT["series"] if found(q.get("q"), s["name"])]
        if a[0] == "shows" and a[1].isdigit() and int(a[1]) in SERIES:
            s = SERIES[int(a[1])]
            if a[2:] == ["alternatelists"]:
                return [{"id": 9000 + s["id"], "dvd_release": True}] if any(e.get("dvd") for e in s["episodes"]) else []
            out, emb = show(s), {}
            if "seasons" in q["embed"]:
                emb["seasons"] = [{"id": s["id"] * 1000 + n, "number": n, "image": {"original": self.img("season-%d-%d" % (s["id"], n))}} for n in sorted({e["season"] for e in s["episodes"]})]
            if "episodes" in q["embed"]:
                emb["episodes"] = [ep(e) for _, e in episodes(s)]
            if "cast" in q["embed"]:
                emb["cast"] = [{"person": {"name": n}, "character": {"name": c}} for n, c in s["cast"]]
            if "crew" in q["embed"]:
                emb["crew"] = [{"type": "Creator", "person": {"name": n}} for n in s["creators"]] + [{"type": "Executive Producer", "person": {"name": n}} for n in s["producers"]]
            if emb:
                out["_embedded"] = emb
            return out
        if a[0] == "alternatelists" and a[1].isdigit() and int(a[1]) - 9000 in SERIES:
            return [{"id": e["id"], "season": k[0], "number": k[1], "_embedded": {"episodes": [ep(e)]}} for k, e in episodes(SERIES[int(a[1]) - 9000], True)]
        return {"name": "Not Found", "status": 404}, 404

    # ChapterDB: chapter sets of the movies whose title has the words searched, as ChapterGrabber XML.
    def chapterdb(self, search):
        if not self.headers.get("ApiKey"):
            return self.send("<error>ApiKey required</error>", 401, "application/xml")
        out = ['<?xml version="1.0" encoding="utf-8"?>', "<results>"]
        for m in CAT["movies"]:
            if m.get("chapters") and found(search, *names(m)):
                out.append('<chapterInfo xmlns="http://jvance.com/2008/ChapterGrabber"><title>%s</title><ref><chapterSetId>%d</chapterSetId></ref>'
                           '<source><duration>%02d:%02d:00</duration></source><chapters>%s</chapters></chapterInfo>'
                           % (escape(m["title"]), m["id"], m["runtime"] // 60, m["runtime"] % 60,
                              "".join("<chapter time=%s name=%s />" % (quoteattr(t), quoteattr(n)) for t, n in m["chapters"])))
        self.send("".join(out) + "</results>", ctype="application/xml")


if __name__ == "__main__":
    port = int(sys.argv[1]) if len(sys.argv) > 1 else 8765
    print("MetaX service stand-in on http://127.0.0.1:%d/" % port, flush=True)
    ThreadingHTTPServer(("127.0.0.1", port), Handler).serve_forever()
