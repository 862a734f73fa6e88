// The functions the add-in calls by name in the map page (GoogleMap.RunScript). Until the maps
// script has loaded and initMap has made the map they do nothing (submitQuery keeps its query).
var map, info, content, found;
var drawn = {}, hidden = {};
var minimal = [
    { featureType: 'poi', stylers: [{ visibility: 'off' }] },
    { featureType: 'transit', stylers: [{ visibility: 'off' }] }
];

function initMap() {
    map = new google.maps.Map(document.getElementById('map'), { center: { lat: 0, lng: 0 }, zoom: 2 });
    info = new google.maps.InfoWindow();
    content = new google.maps.LatLngBounds();
    map.addListener('click', function (e) { post('latlong', e.latLng.lat() + ',' + e.latLng.lng()); });
    map.addListener('zoom_changed', function () { post('zoomchanged', map.getZoom()); });
    if (params.get('mapstyle')) SetMapStyle(params.get('mapstyle'));
    if (query) submitQuery(query);
    if (window.ShowFeatures) ShowFeatures();
}

// Tells the add-in (Browser_WebMessageReceived); outside the add-in's browser there is no one to tell.
function post(command, data) {
    if (window.chrome && chrome.webview) chrome.webview.postMessage({ command: command, data: data });
}

// Colours come as 6 hex digits without '#' ("FF0000") or as names ("red").
function colour(c) {
    return /^[0-9a-f]{6}$/i.test(c) ? '#' + c : c;
}

// Numbers may come as text, with a decimal comma in some cultures.
function num(x) {
    return parseFloat(String(x).replace(',', '.'));
}

// Points are lat,lng pairs: an array or its JSON text.
function path(points) {
    if (typeof points == 'string') points = JSON.parse(points);
    var p = [];
    for (var i = 0; i + 1 < points.length; i += 2) p.push({ lat: num(points[i]), lng: num(points[i + 1]) });
    return p;
}

// Keeps o under id for Overlay, widens the content for ZoomToContent, and shows text on a click.
function add(id, o, points, text) {
    (drawn[id] = drawn[id] || []).push(o);
    points.forEach(function (p) { content.extend(p); });
    if (text) o.addListener('click', function (e) {
        info.setContent(text);
        info.setPosition(e.latLng);
        info.open(map);
    });
}

function stroke(options, strokecolour, strokeopacity, strokeweight) {
    options.strokeColor = colour(strokecolour);
    options.strokeOpacity = num(strokeopacity);
    options.strokeWeight = num(strokeweight);
    return options;
}

function submitQuery(q) {
    if (!map) { query = q; return; }
    var m = /^\s*(-?\d+(?:[.,]\d+)?)\s*[,;]\s*(-?\d+(?:[.,]\d+)?)\s*$/.exec(q);
    if (m) return show({ lat: num(m[1]), lng: num(m[2]) }, q);
    new google.maps.Geocoder().geocode({ address: q }, function (results, status) {
        if (status == 'OK') show(results[0].geometry.location, results[0].formatted_address, results[0].geometry.viewport);
    });
}

function show(position, title, viewport) {
    if (found) found.setMap(null);
    found = new google.maps.Marker({ map: map, position: position, title: title });
    if (viewport) return map.fitBounds(viewport);
    map.setCenter(position);
    map.setZoom(Math.max(map.getZoom(), 12));
}

function SetMapStyle(style) {
    if (!map) return;
    if (style == 'minimal') map.setOptions({ mapTypeId: 'roadmap', styles: minimal });
    else map.setOptions({ mapTypeId: style, styles: null });
}

function ChangeZoom(delta) {
    if (map) map.setZoom(map.getZoom() + delta);
}

function ZoomToContent() {
    if (map && !content.isEmpty()) map.fitBounds(content);
}

function DrawCircle(id, lat, lng, radius, text, strokecolour, strokeopacity, strokeweight, fillcolour, fillopacity) {
    if (!map) return;
    var c = new google.maps.Circle(stroke({
        map: map, center: { lat: num(lat), lng: num(lng) }, radius: num(radius),
        fillColor: colour(fillcolour), fillOpacity: num(fillopacity)
    }, strokecolour, strokeopacity, strokeweight));
    var b = c.getBounds();
    add(id, c, [b.getNorthEast(), b.getSouthWest()], text);
}

function DrawDirections(id, points, mode, strokecolour, strokeopacity, strokeweight, suppressInfoWindows, suppressMarkers) {
    if (!map) return;
    var p = path(points);
    var r = new google.maps.DirectionsRenderer({
        map: map, suppressInfoWindows: suppressInfoWindows, suppressMarkers: suppressMarkers,
        polylineOptions: stroke({}, strokecolour, strokeopacity, strokeweight)
    });
    new google.maps.DirectionsService().route({
        origin: p[0], destination: p[p.length - 1], travelMode: String(mode).toUpperCase(),
        waypoints: p.slice(1, -1).map(function (l) { return { location: l }; })
    }, function (result, status) {
        if (status == 'OK') r.setDirections(result);
    });
    add(id, r, p);
}

function DrawInfoWindow(id, lat, lng, html) {
    if (!map) return;
    var w = new google.maps.InfoWindow({ content: html, position: { lat: num(lat), lng: num(lng) } });
    w.open(map);
    add(id, w, [w.getPosition()]);
}

// position is a ControlPosition name such as 'bottom_left'.
function DrawLegend(id, html, position) {
    if (!map) return;
    var div = document.createElement('div');
    div.className = 'legend';
    div.innerHTML = html;
    map.controls[google.maps.ControlPosition[String(position).toUpperCase()]].push(div);
    add(id, div, []);
}

function DrawMarker(id, lat, lng, icon, title) {
    if (!map) return;
    var m = new google.maps.Marker({ map: map, position: { lat: num(lat), lng: num(lng) }, icon: icon || null, title: title });
    add(id, m, [m.getPosition()]);
}

// With no fill arguments (DrawPolyLine) the points make a polyline.
function DrawPolygon(id, points, text, strokecolour, strokeopacity, strokeweight, fillcolour, fillopacity) {
    if (!map) return;
    var p = path(points), o;
    if (fillcolour == null) o = new google.maps.Polyline(stroke({ map: map, path: p }, strokecolour, strokeopacity, strokeweight));
    else o = new google.maps.Polygon(stroke({
        map: map, paths: p, fillColor: colour(fillcolour), fillOpacity: num(fillopacity)
    }, strokecolour, strokeopacity, strokeweight));
    add(id, o, p, text);
}

// visible 'true' shows, 'false' hides, '' toggles everything drawn with id.
function Overlay(id, visible) {
    if (!drawn[id]) return;
    var shown = visible ? String(visible).toLowerCase() == 'true' : !!hidden[id];
    hidden[id] = !shown;
    drawn[id].forEach(function (o) {
        if (o.style) o.style.display = shown ? '' : 'none';
        else if (o instanceof google.maps.InfoWindow) shown ? o.open(map) : o.close();
        else o.setMap(shown ? map : null);
    });
}
